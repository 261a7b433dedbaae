' Stand-in for the DTM framework library: the parameter control that a page binds to one of its
' arguments by ID.
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls

Namespace IKS.DTM.GUI.ParameterControl

    ''' <summary>
    ''' Once placed on a page, shows the page's argument with the ID ParameterId. An edit, taken when
    ''' the value box is left or Enter is pressed, is stored into the argument and raises the page's
    ''' update-data event; text that is no number is not taken.
    ''' </summary>
    Public Class ParameterControl
        Inherits CParameterControl

        Public Property ParameterId As String
        Public Property LabelWidth As Integer

        Public Sub New()
            AddHandler m_ValueBox.Leave, AddressOf TakeValue
            AddHandler m_ValueBox.KeyDown, Sub(sender As Object, e As KeyEventArgs) If e.KeyCode = Keys.Enter Then TakeValue(sender, e)
        End Sub

        Protected Overrides Function CaptionWidth() As Integer
            Return LabelWidth
        End Function

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e)
            Dim page As CJaldetoAuxPrivateGUI = TryCast(Parent, CJaldetoAuxPrivateGUI)
            If page IsNot Nothing Then FuncArg = page.FunctionArguments.First(Function(a) a.ID = ParameterId)
        End Sub

        Private Sub TakeValue(ByVal sender As Object, ByVal e As EventArgs)
            Dim page As CJaldetoAuxPrivateGUI = TryCast(Parent, CJaldetoAuxPrivateGUI)
            If page Is Nothing OrElse DataState = e_DataState.BadValue OrElse Value = FuncArg.Value Then Return
            FuncArg.Value = Value
            page.RaiseUpdateDataEvent()
        End Sub

    End Class

End Namespace
