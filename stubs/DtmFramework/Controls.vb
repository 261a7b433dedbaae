' Stand-in for the DTM framework library: the controls that method pages are built from.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports IKS.DTM.PrivateFunctions

Namespace JALDETO.GUI.Controls

    Public Class CJaldetoButton
        Inherits Button
    End Class

    ''' <summary>
    ''' The wizard bar: shows "State of Steps" with Back, Next and Cancel. Next goes to State + 1
    ''' (from Steps back to 0), Back to State - 1, Cancel to 0; each click raises StateChanged.
    ''' Setting State raises nothing.
    ''' </summary>
    Public Class CJaldetoProgressBar
        Inherits UserControl

        Public Event StateChanged(ByVal sender As CJaldetoButton, ByVal NewState As Integer)

        Public ReadOnly Property BackButton As New CJaldetoButton With {.Text = "< Back"}
        Public ReadOnly Property NextButton As New CJaldetoButton With {.Text = "Next >"}
        Public ReadOnly Property CancelButton As New CJaldetoButton With {.Text = "Cancel"}
        Private ReadOnly m_StateLabel As New Label With {.AutoSize = True, .Location = New Point(12, 28)}
        Private m_State As Integer
        Private m_Steps As Integer = 3

        Public Sub New()
            Controls.Add(m_StateLabel)
            For Each button As CJaldetoButton In {BackButton, NextButton, CancelButton}
                button.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                AddHandler button.Click, AddressOf Button_Click
                Controls.Add(button)
            Next
            Size = New Size(648, 72)
            BackButton.Location = New Point(Width - 264, 22)
            NextButton.Location = New Point(Width - 180, 22)
            CancelButton.Location = New Point(Width - 90, 22)
            State = 0
        End Sub

        Public Property Steps() As Integer
            Get
                Return m_Steps
            End Get
            Set(ByVal value As Integer)
                m_Steps = value
                State = m_State
            End Set
        End Property

        ''' <summary>
        ''' At state 0 only Next is enabled.
        ''' </summary>
        Public Property State() As Integer
            Get
                Return m_State
            End Get
            Set(ByVal value As Integer)
                m_State = value
                m_StateLabel.Text = m_State & " of " & m_Steps
                If m_State = 0 Then
                    BackButton.Enabled = False
                    NextButton.Enabled = True
                    CancelButton.Enabled = False
                End If
            End Set
        End Property

        Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim newState As Integer = 0
            If sender Is NextButton Then
                newState = If(m_State >= m_Steps, 0, m_State + 1)
            ElseIf sender Is BackButton Then
                newState = m_State - 1
            End If
            If m_State = 0 AndAlso newState <> 0 Then
                BackButton.Enabled = True
                CancelButton.Enabled = True
            End If
            State = newState
            RaiseEvent StateChanged(CType(sender, CJaldetoButton), newState)
        End Sub

    End Class

    ''' <summary>
    ''' Shows one argument: caption (its name), value box and unit. The value shown is the argument's
    ''' value times Conversion, or converted by the method named in SetConversionMethodInfo; Value
    ''' gives the entered value back in the argument's units.
    ''' </summary>
    Public Class CParameterControl
        Inherits UserControl
        Implements ITranslatable

        Public Enum e_ParamType
            Number
            Enumeration
            [String]
        End Enum

        Public Enum e_DataState
            Valid
            BadValue
        End Enum

        Private Const STATUS_ICON_WIDTH As Integer = 36
        Private ReadOnly m_Caption As New Label With {.Dock = DockStyle.Left, .TextAlign = ContentAlignment.MiddleLeft}
        Private ReadOnly m_Unit As New Label With {.Dock = DockStyle.Right, .Width = 72, .TextAlign = ContentAlignment.MiddleLeft}
        Protected ReadOnly m_ValueBox As New TextBox With {.Dock = DockStyle.Fill}
        Private m_FuncArg As IFunctionArgument
        Private m_ConversionMethod As MethodInfo
        Private m_ConversionArgs As IFunctionArgument()
        Private m_SettingValue As Boolean

        Public Property Conversion As Double = 1
        Public Property AppEnv As IAppEnvironment
        Public Property ControlType As e_ParamType
        Public Property Splitter1Pos As Integer = 40

        Public Sub New()
            Controls.Add(m_ValueBox)
            Controls.Add(m_Unit)
            Controls.Add(m_Caption)
            Size = New Size(560, 24)
            AddHandler m_ValueBox.TextChanged, AddressOf ValueBox_TextChanged
        End Sub

        Public Property FuncArg() As IFunctionArgument
            Get
                Return m_FuncArg
            End Get
            Set(ByVal value As IFunctionArgument)
                m_FuncArg = value
                m_Caption.Text = value.Name
                m_Unit.Text = If(m_ConversionMethod Is Nothing, value.Unit, m_ConversionArgs(0).Value)
                ShowValue()
            End Set
        End Property

        Public Property Edit() As Boolean
            Get
                Return Not m_ValueBox.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                m_ValueBox.ReadOnly = Not value
            End Set
        End Property

        ''' <summary>
        ''' BadValue while a Number control holds text that is no number.
        ''' </summary>
        Public ReadOnly Property DataState() As e_DataState
            Get
                If ControlType = e_ParamType.Number AndAlso Not IsNumber(m_ValueBox.Text) Then Return e_DataState.BadValue
                Return e_DataState.Valid
            End Get
        End Property

        ''' <summary>
        ''' In the argument's units; text that is no number passes unchanged.
        ''' </summary>
        Public Property Value() As String
            Get
                Return Convert(m_ValueBox.Text, False)
            End Get
            Set(ByVal value As String)
                m_SettingValue = True
                m_ValueBox.Text = Convert(value, True)
                m_SettingValue = False
            End Set
        End Property

        ''' <summary>
        ''' Names the method that converts between the argument's and the shown units: a public shared
        ''' function (value As Double, toDisplay As Boolean, args() As IFunctionArgument) As Double
        ''' in the assembly file a_Dll of the application folder.
        ''' </summary>
        Public Sub SetConversionMethodInfo(ByVal a_Dll As String, ByVal a_Method As String, ByVal a_args() As IFunctionArgument)
            Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, a_Dll))
            m_ConversionMethod = asm.GetExportedTypes().Select(Function(t) t.GetMethod(a_Method)).First(Function(m) m IsNot Nothing)
            m_ConversionArgs = a_args
        End Sub

        Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CTranslator) Implements JALDETO.GUI.ITranslatable.SetLanguage
            m_Caption.Text = a_Translator.GetEntry(m_FuncArg.Name)
        End Sub

        Friend Sub ShowValue()
            Value = m_FuncArg.Value
        End Sub

        Protected Overridable Function CaptionWidth() As Integer
            Return CInt(Width / 100) * Splitter1Pos + STATUS_ICON_WIDTH
        End Function

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            m_Caption.Width = CaptionWidth()
            MyBase.OnLayout(e)
        End Sub

        ''' <summary>
        ''' A valid value typed by the user, not set through Value, is reported to the method page
        ''' that holds this control.
        ''' </summary>
        Private Sub ValueBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            If m_SettingValue OrElse DataState = e_DataState.BadValue Then Return
            Dim page As Control = Parent
            Do Until page Is Nothing OrElse TypeOf page Is CJaldetoAuxGUIMethod
                page = page.Parent
            Loop
            If page IsNot Nothing Then CType(page, CJaldetoAuxGUIMethod).EditorValueCorrected()
        End Sub

        Private Shared Function IsNumber(ByVal a_Text As String) As Boolean
            Return Double.TryParse(a_Text, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing)
        End Function

        Private Function Convert(ByVal a_Text As String, ByVal a_ToDisplay As Boolean) As String
            If Not IsNumber(a_Text) Then Return a_Text
            Dim number As Double = Double.Parse(a_Text, CultureInfo.InvariantCulture)
            If m_ConversionMethod IsNot Nothing Then
                number = CDbl(m_ConversionMethod.Invoke(Nothing, New Object() {number, a_ToDisplay, m_ConversionArgs}))
            ElseIf a_ToDisplay Then
                number *= Conversion
            Else
                number /= Conversion
            End If
            Return number.ToString(CultureInfo.InvariantCulture)
        End Function

    End Class

    ''' <summary>
    ''' A caption and a combo box side by side.
    ''' </summary>
    Public Class CSelectionControl
        Inherits UserControl

        Public ReadOnly Property Caption As New Label With {.Dock = DockStyle.Left, .TextAlign = ContentAlignment.MiddleLeft}
        Public ReadOnly Property ComboBox As New ComboBox With {.Dock = DockStyle.Left, .DropDownStyle = ComboBoxStyle.DropDownList}

        Public Sub New()
            Controls.Add(ComboBox)
            Controls.Add(Caption)
            Height = 24
        End Sub
    End Class

    ''' <summary>
    ''' A label that the translator re-texts from TranslatorKey; Controls(0) is the Label itself.
    ''' </summary>
    Public Class CJaldetoLabel
        Inherits UserControl
        Implements ITranslatable

        Public Property TranslatorKey As String

        Public Sub New()
            Controls.Add(New Label With {.Dock = DockStyle.Fill})
        End Sub

        Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CTranslator) Implements JALDETO.GUI.ITranslatable.SetLanguage
            Controls(0).Text = a_Translator.GetEntry(TranslatorKey)
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            Controls(0).Font = Font
        End Sub
    End Class

End Namespace
