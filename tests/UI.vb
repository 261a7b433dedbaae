Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the Windows Forms side of a test on the test's own thread.
''' </summary>
Friend Module UI

    Friend Sub PumpUntil(ByVal a_Done As Func(Of Boolean), Optional ByVal a_Seconds As Double = 15)
        Dim giveUp As Date = Date.Now.AddSeconds(a_Seconds)
        Do Until a_Done()
            If Date.Now > giveUp Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Friend Function ShowInForm(ByVal a_Control As Control) As Form
        ' This client size matches the frame window's.
        Dim form As New Form With {.ClientSize = New Size(900, 600)}
        form.Controls.Add(a_Control)
        form.Show()
        ' Lets the new form handle its pending messages before the test inspects the control.
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' The search is depth-first: each child is checked before its own children. A_Name Nothing
    ''' matches any name. The result is Nothing when no control matches.
    ''' </summary>
    Friend Function Find(Of T As Control)(ByVal a_Root As Control, Optional ByVal a_Name As String = Nothing) As T
        For Each child As Control In a_Root.Controls
            If TypeOf child Is T AndAlso (a_Name Is Nothing OrElse child.Name = a_Name) Then Return CType(child, T)
            Dim found As T = Find(Of T)(child, a_Name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Friend Function Field(Of T)(ByVal a_Owner As Object, ByVal a_Name As String) As T
        ' Only fields declared on the object's own runtime type are found, not private fields of
        ' its base classes. A wrong name makes GetField give Nothing, and the call then throws
        ' NullReferenceException.
        Return CType(a_Owner.GetType().GetField(a_Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(a_Owner), T)
    End Function

    ''' <summary>
    ''' Runs a_Action, waits for the message box it leads to, closes it and gives its text.
    ''' </summary>
    Friend Function ReadMessageBox(ByVal a_Action As Action) As String
        Dim text As String = Nothing
        ' The timer is started before the action, because a message box blocks its caller. Its
        ' ticks still run on this thread inside the box's modal loop.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' The box is recognised by its type name, and its text is read from a private
                    ' field.
                    Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                    If box Is Nothing Then Return
                    timer.Stop()
                    text = Field(Of String)(box, "msgbox_text")
                    box.Close()
                End Sub
            timer.Start()
            a_Action()
            ' This also covers an action that only leads to the box later, for example after a
            ' device reply. It throws TimeoutException when no box appears within 15 seconds.
            PumpUntil(Function() text IsNot Nothing)
        End Using
        Return text
    End Function

End Module
