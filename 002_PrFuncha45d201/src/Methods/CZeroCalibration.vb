' Runs a stepwise device procedure whose steps come from control rows passed in as function
' arguments. The constructor parses these rows into up to two tables. On each wizard state change
' a row is picked and its control code decoded; the row then reads device objects, shows the value
' editor, moves on to the second table or writes the edited value. Device replies arrive
' asynchronously in the read, write and error handlers. These handlers mark finished transactions
' in a shared flag array, poll a state byte while a delayed reply is pending, and resume the row's
' follow-up step through AccomplishCtrl_2. The connection is opened on demand and closed once no
' row is waiting and the flags of the current group allow it.
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls
Imports JALDETO.GUI.CJaldetoAuxPrivateGUI
Imports GDC.GUI.Controls

Namespace Methods
    Partial Friend Class CZeroCalibration
        Inherits CJaldetoAuxGUIMethod
        ''' <summary>
        ''' Left edge shared by the editor, selection control, progress bar and message label, so
        ''' all four line up in the parameter panel.
        ''' </summary>
        Private Const CTRL_LEFT As Integer = 32
        Private Const STATUS_ICON_WIDTH As Integer = 36
        Private Const UNIT_WIDTH As Integer = 72
        Private m_Editor As CParameterControl
        Private m_SelectionCtrl As CSelectionControl
        Private m_ProgressCtrl As ProgressBar
        Private m_Message As CJaldetoLabel
        Private m_ComponentsInitialized As Boolean
        ''' <summary>
        ''' Count of rows with control value zero that Init_Ctrl_Screen left out of the selection
        ''' list; adding it to the combo box index turns a list position back into a row index.
        ''' </summary>
        Private m_SelectorOffset As Integer = 0
#Region "Private Members"
        Private m_ActualTime As DateTime
        ''' <summary>
        ''' Deadline for a delayed device reply: now plus the device-reported wait plus three
        ''' seconds, set when item 2249_12 answers with code 13.
        ''' </summary>
        Private m_EndTime As DateTime
        ''' <summary>
        ''' Length of that wait in 100-nanosecond file-time ticks; it becomes the progress bar
        ''' maximum.
        ''' </summary>
        Private m_DelayTime As Double
        ''' <summary>
        ''' Despite its name, this holds the ticks already elapsed since the delay began, and it
        ''' drives the progress bar value.
        ''' </summary>
        Private m_RemainingPeriod As Double
        ''' <summary>
        ''' True while the state byte is being polled; it holds back follow-up steps in the
        ''' CALIB_STAT and default-value handlers and keeps the connection open.
        ''' </summary>
        Private m_DelayedResponse As Boolean = False
        Private m_method_active As Boolean
        Private m_SelectionActive As Boolean = False
        ''' <summary>
        ''' Set by the cancel button and cleared when state 1 starts; while it is set, read replies
        ''' do not run follow-up steps.
        ''' </summary>
        Private m_Cancel As Boolean
        Private m_CommunicationConnected As Boolean = False
        Private m_PreviousState As Integer
        Private m_ReadCommand As String = Nothing
        Private m_WriteCommand As String = Nothing

        ''' <summary>
        ''' Item names of the transaction group in flight; its length sizes m_TransFlags.
        ''' </summary>
        Private m_TransGroup() As String
        ''' <summary>
        ''' One flag per transaction of the current group, set by CheckResponse on response code 0;
        ''' all True means the group is done. It starts empty, so loops over it find nothing
        ''' pending.
        ''' </summary>
        Private m_TransFlags() As Boolean = {}
        Private m_CalStatus As Byte
        ''' <summary>
        ''' Three default values gathered by the &amp;H30 read path; they are reset to Nothing
        ''' before each read, so the offset write starts only after all three fresh replies.
        ''' </summary>
        Private m_ZeroDefault(2) As String
        Private m_KalRückgabeWert(3) As Byte

        ''' <summary>
        ''' Two jagged row tables: index 0 gets the rows before the CTRL_TABLE_02 argument and index
        ''' 1 the rows after it. Without that marker, table 1 stays Nothing.
        ''' </summary>
        Private m_InitialCtrlTables(1)() As CtrlTable
        ''' <summary>
        ''' One slot per table holding the row that is due. AccomplishCtrl_1 runs the first filled
        ''' slot, and steps clear a slot after use, so the next call moves on.
        ''' </summary>
        Private m_ActiveCtrlTables(1) As CtrlTable
        ''' <summary>
        ''' Decoded control code of the current row: element 0 is the high part that picks the
        ''' action, element 1 the low nibble that picks the follow-up in AccomplishCtrl_2.
        ''' </summary>
        Private m_CurrCtrlWord() As Integer = {0, 0}
        Private m_CurrCtrlLine As CtrlTable = Nothing
        Private m_TableNo As Integer = 0
        ''' <summary>
        ''' Slot index chosen by AccomplishCtrl_1; follow-ups &amp;H1 and &amp;H7 clear that slot.
        ''' </summary>
        Private m_ActiveTable As Integer
        ''' <summary>
        ''' True when AccomplishCtrl_1 has jumped straight to the second table, which makes
        ''' follow-up &amp;H7 rerun AccomplishCtrl_1 instead of advancing again.
        ''' </summary>
        Private m_QuickSuccession As Boolean = False
#End Region

        ''' <summary>
        ''' Builds only the designer components: no rows are parsed and m_ComponentsInitialized
        ''' stays False, so StateChanged and SetLanguage do nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub
        ''' <summary>
        ''' Parses the control rows, then builds and places the editor, selection list, progress bar
        ''' and message label. Arguments 0 to 4 have fixed roles below: translator key, edited
        ''' value, edit setting, editor type and conversion.
        ''' </summary>
        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            InitializeComponent()
            ' Dictionaries are loaded and translated before any label is built, so the GetEntry
            ' calls below return translated text.
            Me.Translator.AddDictionaryFile("DTMDataModel")
            Me.Translator.AddDictionaryFile("GDCLibDictionary")
            Me.Translator.RunTranslation(Me.AppEnvironment.Language)

            Dim i, no As Integer
            ' Arguments are scanned in order. The CTRL_TABLE_02 marker sends later rows to table
            ' 1, restarts the row counter and gives the wizard five steps for a two-table run.
            For Each ar As IFunctionArgument In Me.FunctionArguments
                If String.Compare(ar.Value, "CTRL_TABLE_02") = 0 Then
                    no = 1
                    i = 0
                    CJaldetoProgressBar1.Steps = 5
                End If
                ' A row is any non-empty argument starting with H, split on semicolons into seven
                ' fields. For example, H37;KEY;a,b;c,d,e;x;y;5 gives Ctrl H37, Label KEY, Obj1
                ' {a,b}, Obj2 {c,d,e}, Obj68_1 x, Obj68_2 y and FuncArgIndex 5. The empty check
                ' comes first because Substring would throw on an empty value.
                If String.Compare(ar.Value, "") <> 0 AndAlso String.Compare(ar.Value.Substring(0, 1), "H") = 0 Then
                    Dim tmp As String() = ar.Value.Split(";"c)
                    ' ReDim Preserve grows the current table by one row and keeps the earlier
                    ' rows; the first row creates the array from Nothing.
                    ReDim Preserve m_InitialCtrlTables(no)(i)
                    m_InitialCtrlTables(no)(i) = New CtrlTable
                    m_InitialCtrlTables(no)(i).Ctrl = tmp(0)
                    m_InitialCtrlTables(no)(i).Label = tmp(1)
                    Dim obj1() As String = tmp(2).Split(","c)
                    m_InitialCtrlTables(no)(i).Obj1 = obj1
                    Dim obj2() As String = tmp(3).Split(","c)
                    m_InitialCtrlTables(no)(i).Obj2 = obj2
                    m_InitialCtrlTables(no)(i).Obj68_1 = tmp(4)
                    m_InitialCtrlTables(no)(i).Obj68_2 = tmp(5)
                    m_InitialCtrlTables(no)(i).FuncArgIndex = tmp(6)
                    ' -1 marks a row that is not in the selection list until Init_Ctrl_Screen
                    ' gives it a position.
                    m_InitialCtrlTables(no)(i).SelectionIndex = -1
                    i += 1
                End If
            Next
            m_SelectionCtrl = New CSelectionControl
            m_ProgressCtrl = New ProgressBar
            m_Editor = New CParameterControl
            m_Message = New CJaldetoLabel
            ' An empty ID on argument 4 makes its double value a fixed conversion factor.
            ' Otherwise an external conversion method is bound with arguments 4 and 2.
            If String.Compare(a_args(4).ID, "") = 0 Then
                m_Editor.Conversion = Me.FunctionArguments(4).DoubleValue
            Else
                Dim args(1) As IFunctionArgument
                args(0) = a_args(4)
                args(1) = a_args(2)
                m_Editor.SetConversionMethodInfo("GDCLib.dll", "TemperatureConversion", args)
            End If

            m_Editor.AppEnv = Me.AppEnvironment
            ' Argument 1 is the value the editor shows and that write steps send to the device.
            m_Editor.FuncArg = Me.FunctionArguments(1)
            m_Editor.Edit = Me.FunctionArguments(2).Value
            ' Argument 3 picks the editor type; any other text leaves the editor's default type.
            Select Case Me.FunctionArguments(3).Value
                Case "VALUE" : m_Editor.ControlType = CParameterControl.e_ParamType.Number
                Case "COMBOBOX" : m_Editor.ControlType = CParameterControl.e_ParamType.Enumeration
                Case "STRING" : m_Editor.ControlType = CParameterControl.e_ParamType.String
            End Select
            m_Editor.Location = New Point(CTRL_LEFT, 75)
            m_Editor.Visible = True
            m_Editor.Visible = False
            m_Editor.Enabled = False
            Me.ParamPanel.Controls.Add(m_Editor)
            Me.Translator.RegisterCtrl(m_Editor)

            m_SelectionCtrl.Width = m_Editor.Width
            ' Caption width scales the editor's splitter position by its width and adds room for
            ' the status icon. With Width 400 and Splitter1Pos 40: CInt(4) * 40 + 36 = 196,
            ' leaving a combo box of 400 - 196 - 72 = 132.
            m_SelectionCtrl.Caption.Width = CInt(m_Editor.Width / 100) * m_Editor.Splitter1Pos + STATUS_ICON_WIDTH
            m_SelectionCtrl.ComboBox.Width = m_SelectionCtrl.Width - m_SelectionCtrl.Caption.Width - UNIT_WIDTH
            m_SelectionCtrl.Location = New Point(CTRL_LEFT, 50)
            Dim ar1 As New ArrayList
            ar1.Clear()
            ' An empty list is bound so the combo box has a data source before Init_Ctrl_Screen
            ' fills it.
            Me.m_SelectionCtrl.ComboBox.DataSource = ar1
            m_SelectionCtrl.Visible = False
            Me.ParamPanel.Controls.Add(m_SelectionCtrl)

            ' The progress bar and the 50-pixel-high message label span the caption plus the combo
            ' box, the same width as the selection row.
            m_ProgressCtrl.Width = m_SelectionCtrl.ComboBox.Width + m_SelectionCtrl.Caption.Width
            m_ProgressCtrl.Location = New Point(CTRL_LEFT, 100)
            m_ProgressCtrl.Visible = False
            Me.ParamPanel.Controls.Add(m_ProgressCtrl)

            Me.ParamPanel.Controls.Add(m_Message)
            m_Message.Size = New Size(m_SelectionCtrl.ComboBox.Width + m_SelectionCtrl.Caption.Width, 50)

            m_Message.Location = New Point(CTRL_LEFT, 150)
            ' The first child of m_Message is the inner Windows Forms label; border, alignment and
            ' font are set on it directly.
            CType(m_Message.Controls(0), System.Windows.Forms.Label).BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            CType(m_Message.Controls(0), System.Windows.Forms.Label).TextAlign = System.Drawing.ContentAlignment.TopLeft
            CType(m_Message.Controls(0), System.Windows.Forms.Label).Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
            WriteMessage(m_Message, "MSG_NextToStart", FontStyle.Regular, Color.Black)
            m_Message.Visible = True


            If m_InitialCtrlTables(0).Length <= 1 Then
            End If

            ' The translator key comes from argument 0, and translation runs again so the
            ' just-registered message label is translated too.
            Me.TranslatorKey = Me.FunctionArguments(0).Value
            Me.Translator.RegisterCtrl(m_Message)
            Me.Translator.RunTranslation(Me.AppEnvironment.Language)

            Me.SetLanguage(a_env.Language)

            ' Set last, after every control exists; StateChanged and SetLanguage check it, so the
            ' SetLanguage call above skips its list rebuild.
            m_ComponentsInitialized = True
            Me.SetGUIAccess()
        End Sub


        ''' <summary>
        ''' Reacts to wizard states. 0 resets. 1 starts the current table. 2 and 4 run the row
        ''' chosen in table 0 or 1. 3 moves to table 1 or, without one, writes the value. 5 writes
        ''' the value. Exit Sub paths leave m_PreviousState unchanged.
        ''' </summary>
        Protected Overrides Sub StateChanged(ByVal sender As CJaldetoButton, ByVal NewState As Integer)
            If Not m_ComponentsInitialized Then Return
            ' Cancel is handled before the state switch: the flag stops pending read replies from
            ' running follow-ups, and the connection is closed at once.
            If sender Is CJaldetoProgressBar1.CancelButton Then
                Me.m_Cancel = True
                Me.CloseCommunication()
            End If
            Select Case NewState
                Case 0
                    Me.ResetMethod()
                Case 1
                    m_method_active = True
                    m_Cancel = False
                    CJaldetoProgressBar1.BackButton.Enabled = False
                    ' Init_Ctrl_Screen decides whether a choice is needed. With more than one
                    ' entry the wizard waits for the user, and Next leads to state 2.
                    Me.Init_Ctrl_Screen(m_InitialCtrlTables(m_TableNo))
                    If m_SelectionActive Then Exit Select
                    ' With a single choice, row 0 of the table runs at once.
                    m_ActiveCtrlTables(m_TableNo) = m_InitialCtrlTables(m_TableNo)(0)
                    If Me.AccomplishCtrl_1(m_ActiveCtrlTables) = False Then Exit Sub
                Case 2
                    CJaldetoProgressBar1.BackButton.Enabled = False
                    CJaldetoProgressBar1.NextButton.Enabled = False
                    CJaldetoProgressBar1.CancelButton.Enabled = False
                    m_SelectionCtrl.Enabled = False
                    ' The chosen row index is the list position plus the skipped-row offset. With
                    ' rows H00, H10 and H30, the offset is 1 and the list has two entries;
                    ' choosing position 1 picks row 2.
                    m_ActiveCtrlTables(m_TableNo) = _
                        m_InitialCtrlTables(m_TableNo)(m_SelectionCtrl.ComboBox.SelectedIndex + m_SelectorOffset)
                    If Me.AccomplishCtrl_1(m_ActiveCtrlTables) = False Then Exit Sub
                Case 3
                    CJaldetoProgressBar1.BackButton.Enabled = False
                    CJaldetoProgressBar1.NextButton.Enabled = True
                    ' When a second table exists, the wizard moves to it. A table with one row
                    ' skips its selection state by advancing State and runs that row directly.
                    If m_InitialCtrlTables(m_TableNo + 1) IsNot Nothing Then
                        m_TableNo += 1
                        If m_InitialCtrlTables(m_TableNo).Length > 1 Then
                            Me.Init_Ctrl_Screen(m_InitialCtrlTables(m_TableNo))
                        Else
                            CJaldetoProgressBar1.State += 1
                            m_ActiveCtrlTables(m_TableNo) = m_InitialCtrlTables(m_TableNo)(0)
                            If Me.AccomplishCtrl_1(m_ActiveCtrlTables) = False Then Exit Sub
                        End If
                    Else
                        ' In this state a value is written only when the editor holds no bad
                        ' value; otherwise Next is disabled and a red message asks for a valid
                        ' entry.
                        If m_Editor.DataState <> CParameterControl.e_DataState.BadValue Then
                            m_Editor.Enabled = False
                            WriteMessage(m_Message, "MSG_QuitMethod", FontStyle.Regular, Color.Black)
                            Me.FunctionArguments(1).Value = m_Editor.Value
                            Me.RaiseUpdateDataEvent()
                            m_WriteCommand = Me.FunctionArguments(1).CommunicationItem
                            If Me.CommunicationAvailable Then
                                Me.OpenCommunication()
                                ' A one-flag group for the single write of argument 1; the write
                                ' handler sets flag 0 for items it does not map.
                                ReDim m_TransFlags(0)
                                Me.WriteToDevice(Me.FunctionArguments(1))
                            End If
                            CJaldetoProgressBar1.CancelButton.Enabled = False
                        Else
                            WriteMessage(m_Message, "MSG_InvalidValue", FontStyle.Bold, Color.Red)
                            CJaldetoProgressBar1.NextButton.Enabled = False
                        End If
                        ' Retranslates the message just set, so it shows in the current language.
                        m_Message.SetLanguage(Me.Translator)
                    End If
                Case 4
                    CJaldetoProgressBar1.BackButton.Enabled = False
                    CJaldetoProgressBar1.NextButton.Enabled = False
                    m_SelectionCtrl.Enabled = False
                    ' Same row lookup as state 2, but applied to the second table once m_TableNo
                    ' has moved to 1.
                    m_ActiveCtrlTables(m_TableNo) = _
                        m_InitialCtrlTables(m_TableNo)(m_SelectionCtrl.ComboBox.SelectedIndex + m_SelectorOffset)
                    If Me.AccomplishCtrl_1(m_ActiveCtrlTables) = False Then Exit Sub
                Case 5
                    CJaldetoProgressBar1.BackButton.Enabled = False
                    CJaldetoProgressBar1.NextButton.Enabled = True
                    If m_Editor.DataState <> CParameterControl.e_DataState.BadValue Then
                        m_Editor.Enabled = False
                        WriteMessage(m_Message, "MSG_QuitMethod", FontStyle.Regular, Color.Black)
                        Me.FunctionArguments(1).Value = m_Editor.Value
                        Me.RaiseUpdateDataEvent()
                        m_WriteCommand = Me.FunctionArguments(1).CommunicationItem
                        If Me.CommunicationAvailable Then
                            Me.OpenCommunication()
                            ReDim m_TransFlags(0)
                            Me.WriteToDevice(Me.FunctionArguments(1))
                        End If
                        CJaldetoProgressBar1.CancelButton.Enabled = False
                    Else
                        WriteMessage(m_Message, "MSG_InvalidValue", FontStyle.Bold, Color.Red)
                        CJaldetoProgressBar1.NextButton.Enabled = False
                    End If
                    m_Message.SetLanguage(Me.Translator)
            End Select
            ' Records the last state handled here; the early Exit Sub paths skip this.
            m_PreviousState = NewState
        End Sub
        ''' <summary>
        ''' Returns the editor's current value as parameter 1 to the external control.
        ''' </summary>
        Public Overrides Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            a_parameters(1).Value = m_Editor.Value
        End Sub
        ''' <summary>
        ''' Retranslates the selection caption from row 0 and rebuilds the list from every row after
        ''' row 0, without the control-code filter used by Init_Ctrl_Screen.
        ''' </summary>
        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)

            If m_ComponentsInitialized Then
                m_SelectionCtrl.Caption.Text = Me.Translator.GetEntry(m_InitialCtrlTables(m_TableNo)(0).Label)
                Dim tableAr As New ArrayList
                Dim selectedIndex As Integer
                ' The selected position is saved and restored because assigning a new DataSource
                ' resets the combo box selection.
                selectedIndex = Me.m_SelectionCtrl.ComboBox.SelectedIndex

                tableAr.Clear()
                For ii As Integer = 1 To UBound(m_InitialCtrlTables(m_TableNo))
                    tableAr.Add(Me.Translator.GetEntry(m_InitialCtrlTables(m_TableNo)(ii).Label))
                Next
                m_SelectionCtrl.ComboBox.DataSource = tableAr

                m_SelectionCtrl.ComboBox.SelectedIndex = selectedIndex
            End If
        End Sub

#Region "Private Methods"
        ''' <summary>
        ''' One parsed control row: Ctrl holds the H-prefixed code, Label a translator key, Obj1 the
        ''' items to read, Obj2 the items to write, and SelectionIndex the row's list position or
        ''' -1.
        ''' </summary>
        Private Class CtrlTable
            Friend Property Ctrl As String
            Friend Property Label As String
            Friend Property Obj1 As String()
            Friend Property Obj2 As String()
            Friend Property FuncArgIndex As String
            Friend Property Obj68_1 As String
            Friend Property Obj68_2 As String
            Friend Property SelectionIndex As Integer
        End Class
        ''' <summary>
        ''' Returns False when no communication object is attached. That path also shows an error
        ''' and resets the method, so callers simply return.
        ''' </summary>
        Private Function CommunicationAvailable() As Boolean
            '*** if there is no communication device connected to the method
            '*** a warning is shown - the method is cancelled and the GUI access enabled
            If Me.ICommunication Is Nothing Then
                Me.AppEnvironment.ShowMessage( _
                Me.Translator.GetEntry("MsgConnectionNotEstablished"), _
                Me.Translator.GetEntry("CaptionNoConnection"), _
                MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Me.ResetMethod()
                Return False
            Else : Return True
            End If
        End Function
        ''' <summary>
        ''' Sets style and colour, stores the text as a translator key and translates it at once, so
        ''' later SetLanguage calls on the label reuse the same key.
        ''' </summary>
        Private Sub WriteMessage(ByVal Message As CJaldetoLabel, ByVal MessageText As String, _
            ByVal FontStyle As FontStyle, ByVal Color As Color)
            Message.Font = New Font(Message.Font, FontStyle)
            Message.ForeColor = Color
            Message.TranslatorKey = MessageText
            Message.SetLanguage(Me.Translator)
        End Sub
        ''' <summary>
        ''' Puts the wizard back to its start: state 0, first table, no selection, cleared slots and
        ''' offset, no quick succession and a closed connection.
        ''' </summary>
        Private Sub ResetMethod()
            m_method_active = False

            CJaldetoProgressBar1.State = 0
            m_SelectionCtrl.Visible = False
            m_SelectionCtrl.Enabled = True
            m_SelectionActive = False
            m_SelectionCtrl.ComboBox.SelectedIndex = 0
            m_SelectorOffset = 0
            m_Editor.Visible = False
            m_Editor.Enabled = True
            m_ProgressCtrl.Visible = False
            m_TableNo = 0
            ' Clearing both slots makes AccomplishCtrl_1 find nothing to run until state 1 fills a
            ' slot again.
            For ii As Integer = LBound(m_ActiveCtrlTables) To UBound(m_ActiveCtrlTables)
                m_ActiveCtrlTables(ii) = Nothing
            Next
            m_QuickSuccession = False
            WriteMessage(m_Message, "MSG_NextToStart", FontStyle.Regular, Color.Black)
            Me.CloseCommunication()
        End Sub
        ''' <summary>
        ''' Opens the connection once with complete validation; the flag stops a second open while a
        ''' group is in flight.
        ''' </summary>
        Private Sub OpenCommunication()
            If m_CommunicationConnected = False Then
                Me.ICommunication.openConnection(TValidateType.CompleteValidation)
                m_CommunicationConnected = True
            End If
        End Sub
        ''' <summary>
        ''' Closes only a connection this class opened, and only when a communication object exists.
        ''' </summary>
        Private Sub CloseCommunication()
            If Not Me.ICommunication Is Nothing And m_CommunicationConnected = True Then
                Me.ICommunication.closeConnection()
                m_CommunicationConnected = False
            End If
        End Sub
        ''' <summary>
        ''' Fills the selection list for one table. Rows whose control value is zero are counted
        ''' into m_SelectorOffset instead of listed. The position-plus-offset lookup in StateChanged
        ''' matches rows only when such zero rows come before the others.
        ''' </summary>
        Private Sub Init_Ctrl_Screen(ByVal CtlTblCmd() As CtrlTable)
            m_Editor.Visible = False
            m_SelectionCtrl.Caption.Text = Me.Translator.GetEntry(CtlTblCmd(0).Label)
            Dim ar1 As New ArrayList
            Dim intCtrl As Integer
            Dim strCtrl As String
            ar1.Clear()
            m_SelectorOffset = 0
            For ii As Integer = 0 To UBound(CtlTblCmd)
                strCtrl = CtlTblCmd(ii).Ctrl
                ' The second and third characters of Ctrl are read as two digits and combined as
                ' high and low nibble. For H37: 3 * 16 + 7 = 55, which is &H37.
                intCtrl = CInt(strCtrl.Substring(1, 1)) * 16 + CInt(strCtrl.Substring(2, 1))
                If (intCtrl <> 0) Then
                    ar1.Add(Me.Translator.GetEntry(CtlTblCmd(ii).Label))
                    ' Stores the row's list position so each listed row knows where it appears.
                    CtlTblCmd(ii).SelectionIndex = ar1.Count - 1
                Else
                    m_SelectorOffset += 1
                End If
            Next
            Me.m_SelectionCtrl.ComboBox.DataSource = ar1
            Me.m_SelectionCtrl.ComboBox.SelectedIndex = 0

            '** the selection is only activated if the control offers more than one choice
            If (ar1.Count > 1) Then
                WriteMessage(m_Message, "MSG_SelectAndStartCalibration", FontStyle.Regular, Color.Black)
                m_SelectionCtrl.Enabled = True
                m_SelectionCtrl.Visible = True
                m_SelectionActive = True
            Else
                ' With at most one entry, the list stays hidden and the caller runs the table's
                ' first row itself.
                m_SelectionActive = False
            End If
        End Sub
        ''' <summary>
        ''' Runs the first filled slot: it splits the row's control code and dispatches on the high
        ''' part. Returns False when no slot is filled (the default) or when communication is
        ''' missing, and True otherwise.
        ''' </summary>
        Private Function AccomplishCtrl_1(ByRef ActiveCtrlTables() As CtrlTable) As Boolean
            Dim CtrlAvailaible As Boolean = False
            For i As Integer = 0 To ActiveCtrlTables.Length - 1
                If ActiveCtrlTables(i) Is Nothing Then
                    ' The Table(i) is empty
                Else
                    ' The Table(i) is filled
                    CtrlAvailaible = True
                    m_ActiveTable = i
                    m_CurrCtrlLine = ActiveCtrlTables(m_ActiveTable)
                    ' The code is split with masks. H37 gives &H30 and 7, and H12 gives &H10 and
                    ' 2; And binds after the arithmetic, so the whole sum is masked.
                    m_CurrCtrlWord(0) = CInt(m_CurrCtrlLine.Ctrl.Substring(1, 1)) * 16 + CInt(m_CurrCtrlLine.Ctrl.Substring(2, 1)) And &HFFF0
                    m_CurrCtrlWord(1) = CInt(m_CurrCtrlLine.Ctrl.Substring(1, 1)) * 16 + CInt(m_CurrCtrlLine.Ctrl.Substring(2, 1)) And &HF
                    Exit For
                End If
            Next
            If CtrlAvailaible = False Then
                Exit Function
            End If
            Trace.WriteLine(m_CurrCtrlWord(0))

            Dim TableIndex As Integer
            Select Case m_CurrCtrlWord(0)
                ' &H10 and &H30 share the read path; the replies then differ in what the read
                ' handler does with them.
                Case &H10, &H30 ' Read Object 1 Mask obj controlled
                    ' Quick succession applies only in the first table when it has one row, a
                    ' second table exists and slot 0 is filled.
                    If m_TableNo = 0 And (Not m_InitialCtrlTables(1) Is Nothing) And m_InitialCtrlTables(0).Length <= 1 And (Not ActiveCtrlTables(0) Is Nothing) Then
                        TableIndex = CInt(ActiveCtrlTables(0).Ctrl.Substring(1, 1)) * 16 + CInt(ActiveCtrlTables(0).Ctrl.Substring(2, 1)) And &HF
                        ' A low nibble of 0, 1 or 8 stays on this table and reads. Any other value
                        ' advances the wizard by two states and shows the second table's choice
                        ' without reading.
                        If Not (TableIndex = 0 Or TableIndex = 1 Or TableIndex = 8) Then
                            m_TableNo += 1
                            CJaldetoProgressBar1.State += 2
                            Me.Init_Ctrl_Screen(m_InitialCtrlTables(m_TableNo))
                            m_QuickSuccession = True
                        Else
                            m_QuickSuccession = False
                        End If
                    End If
                    ' Unless quick succession has just moved on, the row's objects are read now.
                    ' TableIndex stays 0 where quick succession does not apply.
                    If TableIndex = 0 Or TableIndex = 1 Or TableIndex = 8 Then
                        WriteMessage(m_Message, "MSG_WaitFunctionExecution", FontStyle.Regular, Color.Black)
                        ' Obj1 of the row names the read group, one flag per item. CheckResponse
                        ' runs the follow-up once every flag is set.
                        m_TransGroup = m_CurrCtrlLine.Obj1
                        For ii As Integer = 0 To m_ZeroDefault.Length - 1
                            m_ZeroDefault(ii) = Nothing
                        Next
                        If Me.CommunicationAvailable = False Then Return False
                        'Connect to the device
                        Me.OpenCommunication()
                        'Initialise the busy pool
                        ReDim m_TransFlags(m_TransGroup.Length - 1)
                        'Call the read function for all parameters of the group
                        Dim args() As IFunctionArgument
                        ' The chosen list position selects the reads. Position 1 reads arguments
                        ' 10 to 12, the three zero default items, and position 2 reads argument
                        ' 16. Position 0 issues no read.
                        Select Case m_SelectionCtrl.ComboBox.SelectedIndex
                            Case 0
                            Case 1
                                ReDim args(2)
                                args(0) = FunctionArguments(3 + 6 + 1)
                                args(1) = FunctionArguments(3 + 6 + 2)
                                args(2) = FunctionArguments(3 + 6 + 3)
                                Me.ReadFromDevice(args)
                            Case 2
                                ReDim args(0)
                                args(0) = FunctionArguments(3 + 6 + 7)
                                Me.ReadFromDevice(args)
                        End Select

                    End If
                Case &H20 ' Read Object 1 and load editor continuously
                    Me.AppEnvironment.ShowMessage("read object 1 and load editor continuously", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H40 ' Read Object 1 and copy to Object 2 continuously
                    Me.AppEnvironment.ShowMessage("read object 1 and copy to object 2 continuously", _
                                "Not implemented!", _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H50 ' Actual Edit Object to Object 1
                    Me.AppEnvironment.ShowMessage("actual edit object to object 1", _
                                "Not implemented!", _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H60 ' Actual Edit Object to Object 1 continuously
                    Me.AppEnvironment.ShowMessage("actual edit object to object 1 continuously", _
                                            "Not implemented!", _
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H110 ' Broadcast Cold Start Request
                    Me.AppEnvironment.ShowMessage("send broadcast cold start request", _
                                            "Not implemented!", _
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H130 ' Broadcast Warm Start Request
                    Me.AppEnvironment.ShowMessage("send broadcast warm start request", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H150 ' Broadcast Stop Measurement Request
                    Me.AppEnvironment.ShowMessage("send broadcast stop measurement", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H160 ' Broadcast Start Measurement Request
                    Me.AppEnvironment.ShowMessage("send broadcast start measurement", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H170 ' Broadcast Reset Errors
                    Me.AppEnvironment.ShowMessage("send broadcast reset errors", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                ' Other high parts do no device action and go straight to the follow-up from the
                ' low nibble.
                Case Else
                    AccomplishCtrl_2(m_CurrCtrlWord(1))
            End Select
            Return True
        End Function
        ''' <summary>
        ''' Runs the follow-up step picked by the low nibble. Afterwards it re-enables Next and
        ''' closes the connection when both slots are empty and the checked flags allow it.
        ''' </summary>
        Private Function AccomplishCtrl_2(ByVal Ctrl As Integer) As Boolean
            Select Case Ctrl
                Case &H0 ' Standard (next) Edit Mask
                    Trace.WriteLine("continue normal flow")
                    ' In the first table, &H0 opens the editor. In a later table it writes the
                    ' editor value at once and jumps the wizard to its last step.
                    If m_TableNo = 0 Then
                        m_Editor.Visible = True
                        m_Editor.Enabled = True
                        ' The wording depends on whether the next press of Next is the final step,
                        ' that is State equal to Steps - 1.
                        If CJaldetoProgressBar1.State = CJaldetoProgressBar1.Steps - 1 Then
                            WriteMessage(m_Message, "MSG_AdoptValue", FontStyle.Regular, Color.Black)
                        Else
                            WriteMessage(m_Message, "MSG_NextToContinue", FontStyle.Regular, Color.Black)
                        End If
                    Else
                        Me.FunctionArguments(1).Value = m_Editor.Value
                        Me.RaiseUpdateDataEvent()
                        m_WriteCommand = Me.FunctionArguments(1).CommunicationItem
                        If Me.CommunicationAvailable = False Then Return False
                        Me.OpenCommunication()
                        ReDim m_TransFlags(0)
                        Me.WriteToDevice(Me.FunctionArguments(1))
                        CJaldetoProgressBar1.State = CJaldetoProgressBar1.Steps
                        m_Editor.Enabled = False
                        WriteMessage(m_Message, "MSG_QuitMethod", FontStyle.Regular, Color.Black)
                        CJaldetoProgressBar1.BackButton.Enabled = False
                        CJaldetoProgressBar1.CancelButton.Enabled = False
                    End If
                Case &H1 ' Standard (next) Edit Mask, supress read command
                    Trace.WriteLine("start editor")
                    m_Editor.Visible = True
                    m_Editor.Enabled = True
                    ' The slot is cleared so the next AccomplishCtrl_1 call does not run this row
                    ' again.
                    m_ActiveCtrlTables(m_ActiveTable) = Nothing
                    If CJaldetoProgressBar1.State = CJaldetoProgressBar1.Steps - 1 Then
                        WriteMessage(m_Message, "MSG_AdoptValue", FontStyle.Regular, Color.Black)
                    Else
                        WriteMessage(m_Message, "MSG_NextToContinue", FontStyle.Regular, Color.Black)
                    End If
                ' Writes argument 1, jumps to the final state and clears both slots, so the
                ' connection can close once the write reply sets flag 0.
                Case &H2 ' Write Object 1 to device and Close Dialog
                    Trace.WriteLine("store data and exit")
                    Me.FunctionArguments(1).Value = m_Editor.Value
                    Me.RaiseUpdateDataEvent()
                    m_WriteCommand = Me.FunctionArguments(1).CommunicationItem
                    If Me.CommunicationAvailable = False Then Return False
                    Me.OpenCommunication()
                    ReDim m_TransFlags(0)
                    Me.WriteToDevice(Me.FunctionArguments(1))
                    CJaldetoProgressBar1.State = CJaldetoProgressBar1.Steps
                    m_Editor.Enabled = False
                    WriteMessage(m_Message, "MSG_QuitMethod", FontStyle.Regular, Color.Black)
                    CJaldetoProgressBar1.BackButton.Enabled = False
                    CJaldetoProgressBar1.CancelButton.Enabled = False
                    For i As Integer = 0 To m_ActiveCtrlTables.Length - 1
                        m_ActiveCtrlTables(i) = Nothing
                    Next
                Case &H3 ' End Dialog
                    Me.ResetMethod()
                ' Same as &H2, but the editor stays visible, though disabled, showing the stored
                ' value.
                Case &H4 ' Wait for key then store data and end Dialog
                    Trace.WriteLine("wait for key then store data and exit")
                    Me.FunctionArguments(1).Value = m_Editor.Value
                    Me.RaiseUpdateDataEvent()
                    m_WriteCommand = Me.FunctionArguments(1).CommunicationItem
                    If Me.CommunicationAvailable = False Then Return False
                    Me.OpenCommunication()
                    ReDim m_TransFlags(0)
                    Me.WriteToDevice(Me.FunctionArguments(1))
                    CJaldetoProgressBar1.State = CJaldetoProgressBar1.Steps
                    m_Editor.Enabled = False
                    m_Editor.Visible = True
                    WriteMessage(m_Message, "MSG_QuitMethod", FontStyle.Regular, Color.Black)
                    CJaldetoProgressBar1.BackButton.Enabled = False
                    CJaldetoProgressBar1.CancelButton.Enabled = False
                    For i As Integer = 0 To m_ActiveCtrlTables.Length - 1
                        m_ActiveCtrlTables(i) = Nothing
                    Next
                Case &H5 ' Wait for Key, Supress write command
                    Me.AppEnvironment.ShowMessage("wait for key then exit", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H6 ' Start Dialog 1 and supress read command when return
                    Me.AppEnvironment.ShowMessage("start dialog 1", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &H7 ' Start Dialog 2 from current
                    Trace.WriteLine("start dialog 2")
                    ' Clears this row's slot before moving on; with quick succession, the rerun of
                    ' AccomplishCtrl_1 then finds only a later filled slot, if any.
                    m_ActiveCtrlTables(m_ActiveTable) = Nothing
                    If Me.m_QuickSuccession = False Then
                        CJaldetoProgressBar1.State += 1
                        CJaldetoProgressBar1.BackButton.Enabled = False
                        ' Without quick succession, the wizard steps to the second table and shows
                        ' its choice; with it, the table has already moved.
                        m_TableNo = m_TableNo + 1
                        Me.Init_Ctrl_Screen(m_InitialCtrlTables(m_TableNo))
                    Else
                        Me.AccomplishCtrl_1(m_ActiveCtrlTables)
                    End If
                Case &H8 ' Wait for Data, Store after quit
                    Me.AppEnvironment.ShowMessage("start editor and store data direct after leaving editor", _
                                            "Not implemented!", _
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &HA ' Store data and leave Menu
                    Me.AppEnvironment.ShowMessage("store data and leave menu", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case &HB ' Leave Menu without storing data
                    Me.AppEnvironment.ShowMessage("leave menu without storing data", _
                        "Not implemented!", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            End Select
            ' Next is re-enabled after every follow-up, so the user can continue even after a
            ' write step.
            CJaldetoProgressBar1.NextButton.Enabled = True
            Dim i1 As Integer
            Dim Disable_Commands As Boolean = True
            ' Flags are checked only when not cancelled and the list position is not 0; otherwise
            ' closing depends on the slots alone.
            If Not m_Cancel And m_SelectionCtrl.ComboBox.SelectedIndex <> 0 Then
                For i1 = 0 To m_TransFlags.Length - 1
                    If m_TransFlags(i1) = False Then
                        Disable_Commands = False
                        Exit For
                    End If
                Next
            End If
            If m_ActiveCtrlTables(0) Is Nothing And m_ActiveCtrlTables(1) Is Nothing And Disable_Commands Then Me.CloseCommunication()

            Return True
        End Function
        ''' <summary>
        ''' The whole method is disabled while the environment has no communication object.
        ''' </summary>
        Private Sub SetGUIAccess()
            If Me.AppEnvironment.Communication Is Nothing Then
                Me.Enabled = False
            Else
                Me.Enabled = True
            End If
        End Sub


#End Region
#Region "Event handlers"
        ''' <summary>
        ''' After data has been passed to the external control, access is evaluated again, because
        ''' the environment's communication may have changed.
        ''' </summary>
        Private Sub CZeroCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
            Me.SetGUIAccess()

        End Sub
        ''' <summary>
        ''' Handles only items counted by this method's read or write counters. For those it closes
        ''' the connection and shows the item, response code, text and class.
        ''' </summary>
        Protected Overrides Sub ICommunication_ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
            If Not (Me.CommItemInCounter(a_args.Item, CTransactionCounter.eTransactionType.READ) _
            Or Me.CommItemInCounter(a_args.Item, CTransactionCounter.eTransactionType.WRITE)) Then

                Return

            End If

            MyBase.ICommunication_ErrorAsyncEvent(a_args)
            Me.CloseCommunication()
            Me.AppEnvironment.ShowMessage( _
                "Error reading/writing " & a_args.Item & _
                ControlChars.NewLine & "Response Code: " & _
                a_args.ResponseCode(0).ToString & ControlChars.NewLine & _
                "Error Message: " & a_args.ResponseCodeText & _
                ControlChars.NewLine & "Error Class: " & _
                a_args.ResponseCodeClass.ToString, _
                "Communication Error", _
                MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

        End Sub
        ''' <summary>
        ''' Filters replies to this method's reads, then handles each item. It finishes by marking
        ''' the reply's flag through CheckResponse and closing the connection when nothing is
        ''' pending.
        ''' </summary>
        Protected Overrides Sub ICommunication_ReadAsyncEvent(ByVal a_args As IReadItemEventArgs)
            ' The two items polled while a delayed reply is pending; flags are sized to match.
            Dim TransReadGroup() As String = New String() {"_STATE_BYTE", "CALIB_STAT"}
            ' Stays 0 for every item except the three default items, so other replies mark flag 0.
            Dim BusyPool As Integer
            Trace.WriteLine(m_ReadCommand & " - Read Event")
            Trace.WriteLine(a_args.ResponseCodeText)

            If Not (Me.CommItemInCounter(a_args.Item, CTransactionCounter.eTransactionType.READ)) Then
                Exit Sub

            End If

            MyBase.ICommunication_ReadAsyncEvent(a_args)

            Select Case a_args.Item
                Case "2249_12" ' Zero Offset Exact
                    ' Code 0 is a normal reply, code 13 starts timed polling and code 32 shows the
                    ' busy message.
                    Select Case a_args.ResponseCode(0)
                        Case 0
                            Select Case m_CurrCtrlWord(0)
                                Case &H10 ' Read Object 1 Mask obj controlled
                                    m_Editor.Value = a_args.DoubleValue.ToString
                                    AccomplishCtrl_2(m_CurrCtrlWord(1))
                                    ' The follow-up step has run: CheckResponse must not run it
                                    ' again, nor set a flag of a write group that it started.
                                    Exit Sub
                                Case &H20, &H30, &H40, &H50 ' Read Object 1 and write to Display obj controlled
                                Case &H60 ' Read Object 1 and copy to Object 2 continuously
                            End Select
                            m_ReadCommand = Nothing
                        Case 13
                            m_DelayedResponse = True
                            m_ActualTime = Date.Now
                            '** to avoid double error count of TCPIP subsystem
                            '** 3 sec >> error-count(TCPIP) * transmit_delay
                            m_EndTime = m_ActualTime.AddMilliseconds(a_args.IntValue * 100 + 3000)
                            ' With IntValue 20, the wait is 20 * 100 + 3000 = 5000 ms, so
                            ' m_DelayTime is 50,000,000 ticks, inside the Integer range and used
                            ' unchanged as the maximum.
                            m_DelayTime = m_EndTime.ToFileTime - m_ActualTime.ToFileTime
                            m_ProgressCtrl.Visible = True
                            m_ProgressCtrl.Maximum = If(m_DelayTime < Integer.MaxValue, CInt(m_DelayTime), Integer.MaxValue)
                            m_ProgressCtrl.Value = 0
                            'Connect to the device
                            Me.OpenCommunication()
                            'Initialise the busy pool
                            m_TransGroup = TransReadGroup
                            ReDim m_TransFlags(Me.m_TransGroup.Length - 1)
                            'Call the read function for all parameters of the group
                            Me.ReadFromDevice(Me.FunctionArguments(3 + 14))
                        Case 32
                            WriteMessage(m_Message, "MSG_Busy", FontStyle.Bold, Color.Red)
                            ' Next stays disabled while the device reports busy.
                            CJaldetoProgressBar1.NextButton.Enabled = False
                    End Select
                Case "_STATE_BYTE"
                    If Date.Now < m_EndTime Then
                        If Not m_Cancel Then
                            ' Elapsed ticks are the full wait minus what is left: 2 s into a 5 s
                            ' wait gives 50,000,000 - 30,000,000 = 20,000,000.
                            m_RemainingPeriod = m_DelayTime - (m_EndTime.ToFileTime - Date.Now.ToFileTime)
                            m_ProgressCtrl.Value = If(m_RemainingPeriod < Integer.MaxValue AndAlso CInt(m_RemainingPeriod) <= m_ProgressCtrl.Maximum, CInt(m_RemainingPeriod), Integer.MaxValue)
                            ' Bit &H40 clear means keep polling argument 17. When the bit is set,
                            ' polling ends, the bar fills and argument 18 is read.
                            If (a_args.IntValue And &H40) <> &H40 Then
                                m_TransGroup = TransReadGroup
                                ReDim m_TransFlags(Me.m_TransGroup.Length - 1)
                                'Call the read function for all parameters of the group
                                Me.ReadFromDevice(Me.FunctionArguments(3 + 14))
                            Else
                                m_ProgressCtrl.Visible = False
                                m_ProgressCtrl.Value = m_ProgressCtrl.Maximum
                                m_DelayedResponse = False
                                Me.ReadFromDevice(Me.FunctionArguments(3 + 15))
                            End If
                        End If
                    ElseIf m_method_active Then
                        WriteMessage(m_Message, "MSG_Timeout_CalibrationFailed", FontStyle.Bold, Color.Red)
                        m_DelayedResponse = False
                    End If
                Case "CALIB_STAT"
                    ' The status byte is stored; the follow-up runs only when not cancelled,
                    ' active and not waiting on a delayed reply.
                    m_CalStatus = CByte(a_args.IntValue)
                    If Not m_Cancel And m_method_active And Not m_DelayedResponse Then
                        Select Case m_CurrCtrlWord(0)
                            Case &H10 ' Read Object 1 Mask obj controlled
                                m_Editor.Value = a_args.Value
                        End Select
                        AccomplishCtrl_2(m_CurrCtrlWord(1))
                    End If
                ' Each default value is stored with its own flag index (0, 1 and 2), matching the
                ' three reads issued for list position 1.
                Case "2159_37" ' Zero offset 1 default
                    Trace.WriteLine("Zero offset 1 Default")
                    m_ZeroDefault(0) = a_args.Value
                    BusyPool = 0
                Case "2415_37" ' Zero offset 2 default
                    Trace.WriteLine("Zero offset 2 Default")
                    m_ZeroDefault(1) = a_args.Value
                    BusyPool = 1
                Case "2671_37" ' Zero offset 3 default
                    Trace.WriteLine("Zero offset 3 Default")
                    m_ZeroDefault(2) = a_args.Value
                    BusyPool = 2
                    If Not m_Cancel And m_method_active And Not m_DelayedResponse Then

                        Select Case m_CurrCtrlWord(0)
                            Case &H10 ' Read Object 1 Mask obj controlled
                            Case &H20 ' Read Object 1 and write to Display obj controlled
                            Case &H30 ' Read Object 1 and write to Display obj controlled
                                ' For strings, VB's <> Nothing compares with the empty string, so
                                ' an empty reply counts as missing and blocks the write.
                                If (m_ZeroDefault(0) <> Nothing) And _
                                   (m_ZeroDefault(1) <> Nothing) And _
                                   (m_ZeroDefault(2) <> Nothing) Then
                                    Dim args(2) As IFunctionArgument
                                    ' The write targets come from Obj2 of the selected row. Obj2
                                    ' must list at least three items, because the write handler
                                    ' sets flag index 2 in the array sized here.
                                    m_TransGroup = m_InitialCtrlTables(m_TableNo)(m_SelectionCtrl.ComboBox.SelectedIndex + m_SelectorOffset).Obj2
                                    ReDim m_TransFlags(Me.m_TransGroup.Length - 1)

                                    ' The values just read in arguments 10 to 12 are copied into
                                    ' arguments 13 to 15, and those three are written as one
                                    ' group.
                                    Me.FunctionArguments(3 + 10).Value = Me.FunctionArguments(3 + 7).Value
                                    args(0) = Me.FunctionArguments(3 + 10)
                                    Me.FunctionArguments(3 + 11).Value = Me.FunctionArguments(3 + 8).Value
                                    args(1) = Me.FunctionArguments(3 + 11)
                                    Me.FunctionArguments(3 + 12).Value = Me.FunctionArguments(3 + 9).Value
                                    args(2) = Me.FunctionArguments(3 + 12)
                                    Me.WriteToDevice(args)
                                    ' This read reply must not set a flag of the write group.
                                    Exit Sub
                                End If
                            Case &H40 ' Read Object 1 and write to Display obj controlled
                            Case &H50 ' Read Object 1 and write to Display obj controlled
                        End Select
                    End If
            End Select

            ' Marks this reply's flag and may run the follow-up when the group is complete.
            CheckResponse(a_args.ResponseCode(0), BusyPool)

            Dim i As Integer
            Dim Disable_Commands As Boolean = True
            For i = 0 To m_TransFlags.Length - 1
                If m_TransFlags(i) = False Then
                    Disable_Commands = False
                    Exit For
                End If
            Next
            ' Closes only when both slots are empty, no delayed reply is pending and every flag is
            ' set.
            If m_ActiveCtrlTables(0) Is Nothing And m_ActiveCtrlTables(1) Is Nothing And m_DelayedResponse = False And Disable_Commands Then Me.CloseCommunication()
        End Sub
        ''' <summary>
        ''' Write replies for the three zero offset items map to flags 0 to 2; any other counted
        ''' item uses flag 0, as the single write of argument 1 does.
        ''' </summary>
        Protected Overrides Sub ICommunication_WriteAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
            Dim ReturnIndex As Integer
            Trace.WriteLine(m_WriteCommand & " - Write Event")
            Trace.WriteLine(a_args.ResponseCodeText)

            If Not (Me.CommItemInCounter(a_args.Item, CTransactionCounter.eTransactionType.WRITE)) Then
                Exit Sub
            Else
                MyBase.ICommunication_WriteAsyncEvent(a_args)
            End If
            Select Case a_args.Item
                Case "2159_32" ' Zero offset 1
                    Trace.WriteLine("Zero offset 1")
                    ReturnIndex = 0
                Case "2415_32" ' Zero offset 2
                    Trace.WriteLine("Zero offset 2")
                    ReturnIndex = 1
                Case "2671_32" ' Zero offset 3
                    Trace.WriteLine("Zero offset 3")
                    ReturnIndex = 2
            End Select
            ' True when the group is complete, or when the code was not 0 and so set no flag.
            Dim Disable_Commands As Boolean = CheckResponse(a_args.ResponseCode(0), ReturnIndex)
            If m_ActiveCtrlTables(0) Is Nothing And m_ActiveCtrlTables(1) Is Nothing And Disable_Commands Then _
            Me.CloseCommunication()

        End Sub
        ''' <summary>
        ''' On code 0, sets the reply's flag and reports whether all flags are set. Other codes
        ''' leave the flags alone and return True, and code 32 also shows the busy message. With
        ''' three flags, replies for index 0 and 1 give True, True, False and return False; the
        ''' third completes the group.
        ''' </summary>
        Private Function CheckResponse(ByVal ResponseCode As Integer, ByVal ResponseIndex As Integer) As Boolean
            Dim Disable_Commands As Boolean = True
            Select Case ResponseCode
                Case 0
                    m_TransFlags(ResponseIndex) = True
                    For ii As Integer = 0 To m_TransFlags.Length - 1
                        If m_TransFlags(ii) = False Then Disable_Commands = False : Exit For
                    Next
                    ' Within the group's last reply, the follow-up runs only between the start
                    ' state and the final state, so replies after a reset or the final write do
                    ' not start another step.
                    If CJaldetoProgressBar1.State <> CJaldetoProgressBar1.Steps _
                    And (CJaldetoProgressBar1.State > 0) _
                    And Disable_Commands _
                    Then
                        AccomplishCtrl_2(m_CurrCtrlWord(1))
                    End If
                Case 5
                Case 6
                Case 1
                Case 13
                    Trace.WriteLine("Delayed response")
                Case 32
                    WriteMessage(m_Message, "MSG_Busy", FontStyle.Bold, Color.Red)
            End Select
            Return Disable_Commands
        End Function
#End Region
    End Class
End Namespace
