' Shows a current-output configuration page: it reads a fixed, index-addressed list of function
' arguments, builds parameter controls for the current limits and for the output range of each
' device variable, and feeds the chosen values into a CGDCCurrentOutput curve control. The
' constructor runs InitializeComponent and then MyInitialize. MyInitialize loads translations,
' colors the headline, creates the controls and fills the curve once. UpdateCtrl copies argument
' values and control texts into the curve; it runs again on Load and whenever the base class
' raises UpdateDataToExternalControlFinished. The option, communication, HART and device variable
' selectors decide which 0% current and which range pair are used. A 0% value above the 100% value
' replaces the curve with Panel1.
Imports System.Windows.Forms
Imports IKS.DTM.GUI.ParameterControl
Imports GDC.GUI.Controls


Public Class CSignalOutput
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUI

#Region "Member Variables"

    ''' <summary>
    ''' Indices into FunctionArguments. Every read in this class goes through FunctionArguments.Item
    ''' with these numbers, so each constant must match the position of its argument in the argument
    ''' list.
    ''' </summary>
    Private Const PARAM_HEADLINE_TEXT As Integer = 0
    Private Const SELECTOR_COMMUNICATION_SELECT As Integer = 1
    Private Const SELECTOR_HART_ENABLED As Integer = 2
    Private Const PARAM_DEVICE_VARIABLE_SELECTION As Integer = 3

    ''' <summary>
    ''' CreateControls binds indices 3 to 26 to ParameterControls. UpdateCtrl also reads the
    ''' currents at 4, 5 and 6 directly as doubles. For the range entries 7 to 26 it reads only the
    ''' Unit of the 0% argument; the values come from the controls' text.
    ''' </summary>
    Private Const PARAM_CURRENT_MIN_NON_HART As Integer = 4
    Private Const PARAM_CURRENT_MIN_HART As Integer = 5
    Private Const PARAM_CURRENT_MAX As Integer = 6
    Private Const PARAM_VOLUME_FLOW_MIN As Integer = 7
    Private Const PARAM_VOLUME_FLOW_MAX As Integer = 8
    Private Const PARAM_VELOCITY_OF_SOUND_MIN As Integer = 9
    Private Const PARAM_VELOCITY_OF_SOUND_MAX As Integer = 10
    Private Const PARAM_MASS_FLOW_MIN As Integer = 11
    Private Const PARAM_MASS_FLOW_MAX As Integer = 12
    Private Const PARAM_FLOW_SPEED_MIN As Integer = 13
    Private Const PARAM_FLOW_SPEED_MAX As Integer = 14
    Private Const PARAM_GAIN_MIN As Integer = 15
    Private Const PARAM_GAIN_MAX As Integer = 16
    Private Const PARAM_SNR_MIN As Integer = 17
    Private Const PARAM_SNR_MAX As Integer = 18
    Private Const PARAM_DIAG_FLOW_SPEED_MIN As Integer = 19
    Private Const PARAM_DIAG_FLOW_SPEED_MAX As Integer = 20
    Private Const PARAM_DIAG_VELOCITY_OF_SOUND_MIN As Integer = 21
    Private Const PARAM_DIAG_VELOCITY_OF_SOUND_MAX As Integer = 22
    Private Const PARAM_DIAG_GAIN_MIN As Integer = 23
    Private Const PARAM_DIAG_GAIN_MAX As Integer = 24
    Private Const PARAM_DIAG_SNR_MIN As Integer = 25
    Private Const PARAM_DIAG_SNR_MAX As Integer = 26

    ''' <summary>
    ''' Indices 27 to 37 get no control of their own. UpdateCtrl reads them only to configure the
    ''' curve, the HART choice and the special-function label.
    ''' </summary>
    Private Const PARAM_ERROR_CURRENT As Integer = 27
    Private Const PARAM_EXT_CURRENT_RANGE_MIN_NON_HART As Integer = 28
    Private Const PARAM_EXT_CURRENT_RANGE_MIN_HART As Integer = 29
    Private Const PARAM_EXT_CURRENT_RANGE_MAX As Integer = 30

    Private Const PARAM_POLARITY As Integer = 31

    Private Const PARAM_LIMITATION_MIN As Integer = 32
    Private Const PARAM_LIMITATION_MAX As Integer = 33
    Private Const PARAM_LFC As Integer = 34
    Private Const PARAM_LFC_HYST As Integer = 35

    Private Const PARAM_SPECIAL_FUNCTION As Integer = 36
    Private Const PARAM_OPTION As Integer = 37

    ''' <summary>
    ''' Translator keys for the two label texts that SetLanguage fills.
    ''' </summary>
    Private Const NAME_INVALID_RANGE_VALUES As String = "LBL_InvalidRangeValues"
    Private Const NAME_SPECIAL_FUNCTION_NOT_CONSIDERED As String = "LBL_SpecialFunctionNotConsidered"

    ''' <summary>
    ''' One control for the device variable selector, three for the currents, and a 0%/100% pair for
    ''' each of the ten selectable device variables. UpdateCtrl reads the Value text of the pair
    ''' picked by the selector.
    ''' </summary>
    Dim m_DeviceVariableSelection As ParameterControl
    Dim m_CurrentMinNonHART As ParameterControl
    Dim m_CurrentMinHART As ParameterControl
    Dim m_CurrentMaxHART As ParameterControl
    Dim m_RangeMinFV As ParameterControl
    Dim m_RangeMaxFV As ParameterControl
    Dim m_RangeMinVF As ParameterControl
    Dim m_RangeMaxVF As ParameterControl
    Dim m_RangeMinMF As ParameterControl
    Dim m_RangeMaxMF As ParameterControl
    Dim m_RangeMinFlowSpeed As ParameterControl
    Dim m_RangeMaxFlowSpeed As ParameterControl
    Dim m_RangeMinGain As ParameterControl
    Dim m_RangeMaxGain As ParameterControl
    Dim m_RangeMinSNR As ParameterControl
    Dim m_RangeMaxSNR As ParameterControl
    Dim m_RangeMinDiagFlowSpeed As ParameterControl
    Dim m_RangeMaxDiagFlowSpeed As ParameterControl
    Dim m_RangeMinDiagVF As ParameterControl
    Dim m_RangeMaxDiagVF As ParameterControl
    Dim m_RangeMinDiagGain As ParameterControl
    Dim m_RangeMaxDiagGain As ParameterControl
    Dim m_RangeMinDiagSNR As ParameterControl
    Dim m_RangeMaxDiagSNR As ParameterControl

    ''' <summary>
    ''' Curve control docked into Panel2; it receives every value UpdateCtrl derives.
    ''' </summary>
    Dim m_SignalOutputCtrl As CGDCCurrentOutput
    Dim m_InfoLabel As Label

#End Region

#Region "Constructor"
    ''' <summary>
    ''' The order is base constructor, then designer layout, then MyInitialize. This way the
    ''' designer labels and panels exist before translations and dynamic controls are applied to
    ''' them.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyInitialize()
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Initializes the user interface.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MyInitialize()
        'multi language support
        Translator.AddDictionaryFile("PrFunc_ha45d201")
        ' The dictionary file is added before SetLanguage looks up this class's two label keys.
        ' CreateControls must run before UpdateCtrl, because UpdateCtrl dereferences every control
        ' field it creates.
        Me.SetLanguage(AppEnvironment.Language)

        'set color scheme
        Me.SetStyleGuideColors()

        'create parameter controls
        Me.CreateControls()

        'update controls
        Me.UpdateCtrl()

    End Sub

    ''' <summary>
    ''' Only the headline panel gets a style-guide color here; the other controls keep their
    ''' designer colors.
    ''' </summary>
    Private Sub SetStyleGuideColors()
        pnl_Headline.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
    End Sub

    ''' <summary>
    ''' Builds each ParameterControl the same way: bind it to its argument, place it, fix its size
    ''' and label width, and add it to the form. All 0% range controls share one position and all
    ''' 100% range controls share another, so the pairs lie on top of each other. The HART and
    ''' non-HART minimum current controls also share one position.
    ''' </summary>
    Private Sub CreateControls()
        ' Device Variable 
        m_DeviceVariableSelection = New ParameterControl
        ' The binding uses the argument's ID rather than its index, so the index constant matters
        ' only for finding the argument in FunctionArguments.
        m_DeviceVariableSelection.ParameterId = FunctionArguments.Item(PARAM_DEVICE_VARIABLE_SELECTION).ID

        m_DeviceVariableSelection.Location = New System.Drawing.Point(10, 35)
        m_DeviceVariableSelection.Size = New System.Drawing.Size(265, 30)
        m_DeviceVariableSelection.LabelWidth = 100
        Me.Controls.Add(m_DeviceVariableSelection)

        ' CurrentMinNonHART
        m_CurrentMinNonHART = New ParameterControl
        m_CurrentMinNonHART.ParameterId = FunctionArguments.Item(PARAM_CURRENT_MIN_NON_HART).ID

        ' Both minimum current controls sit at (10, 335) with the same size; UpdateCtrl chooses
        ' which one is visible.
        m_CurrentMinNonHART.Location = New System.Drawing.Point(10, 335)
        m_CurrentMinNonHART.Size = New System.Drawing.Size(245, 30)
        m_CurrentMinNonHART.LabelWidth = 100
        Me.Controls.Add(m_CurrentMinNonHART)


        ' CurrentMinHART
        m_CurrentMinHART = New ParameterControl
        m_CurrentMinHART.ParameterId = FunctionArguments.Item(PARAM_CURRENT_MIN_HART).ID

        ' UpdateCtrl makes exactly one of this and the non-HART control visible whenever the
        ' option value is 0, 1 or 2. For other option values, visibility stays as the designer or
        ' an earlier call left it.
        m_CurrentMinHART.Location = New System.Drawing.Point(10, 335)
        m_CurrentMinHART.Size = New System.Drawing.Size(245, 30)
        m_CurrentMinHART.LabelWidth = 100
        Me.Controls.Add(m_CurrentMinHART)

        ' CurrentMaxHART
        m_CurrentMaxHART = New ParameterControl
        m_CurrentMaxHART.ParameterId = FunctionArguments.Item(PARAM_CURRENT_MAX).ID

        ' There is a single maximum current control, shown in every mode, because the 100% current
        ' has no HART variant.
        m_CurrentMaxHART.Location = New System.Drawing.Point(10, 85)
        m_CurrentMaxHART.Size = New System.Drawing.Size(245, 30)
        m_CurrentMaxHART.LabelWidth = 100
        Me.Controls.Add(m_CurrentMaxHART)

        ' VolumeFlow at 0% of output range
        m_RangeMinFV = New ParameterControl
        m_RangeMinFV.ParameterId = FunctionArguments.Item(PARAM_VOLUME_FLOW_MIN).ID

        ' Every 0% range control is placed at (268, 415) and every 100% range control at (567,
        ' 415).
        m_RangeMinFV.Location = New System.Drawing.Point(268, 415)
        m_RangeMinFV.Size = New System.Drawing.Size(245, 30)
        m_RangeMinFV.LabelWidth = 100
        Me.Controls.Add(m_RangeMinFV)

        ' VolumeFlow at 100% of output range
        m_RangeMaxFV = New ParameterControl
        m_RangeMaxFV.ParameterId = FunctionArguments.Item(PARAM_VOLUME_FLOW_MAX).ID

        m_RangeMaxFV.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxFV.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxFV.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxFV)

        ' VelocityOfSound at 0% of output range
        m_RangeMinVF = New ParameterControl
        m_RangeMinVF.ParameterId = FunctionArguments.Item(PARAM_VELOCITY_OF_SOUND_MIN).ID

        m_RangeMinVF.Location = New System.Drawing.Point(268, 415)
        m_RangeMinVF.Size = New System.Drawing.Size(245, 30)
        m_RangeMinVF.LabelWidth = 100
        Me.Controls.Add(m_RangeMinVF)

        ' VelocityOfSound at 100% of output range
        m_RangeMaxVF = New ParameterControl
        m_RangeMaxVF.ParameterId = FunctionArguments.Item(PARAM_VELOCITY_OF_SOUND_MAX).ID

        m_RangeMaxVF.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxVF.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxVF.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxVF)

        ' MassFlow at 0% of output range
        m_RangeMinMF = New ParameterControl
        m_RangeMinMF.ParameterId = FunctionArguments.Item(PARAM_MASS_FLOW_MIN).ID

        m_RangeMinMF.Location = New System.Drawing.Point(268, 415)
        m_RangeMinMF.Size = New System.Drawing.Size(245, 30)
        m_RangeMinMF.LabelWidth = 100
        Me.Controls.Add(m_RangeMinMF)

        ' MassFlow at 100% of output range
        m_RangeMaxMF = New ParameterControl
        m_RangeMaxMF.ParameterId = FunctionArguments.Item(PARAM_MASS_FLOW_MAX).ID

        m_RangeMaxMF.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxMF.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxMF.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxMF)

        ' FlowSpeed at 0% of output range
        m_RangeMinFlowSpeed = New ParameterControl
        m_RangeMinFlowSpeed.ParameterId = FunctionArguments.Item(PARAM_FLOW_SPEED_MIN).ID

        m_RangeMinFlowSpeed.Location = New System.Drawing.Point(268, 415)
        m_RangeMinFlowSpeed.Size = New System.Drawing.Size(245, 30)
        m_RangeMinFlowSpeed.LabelWidth = 100
        Me.Controls.Add(m_RangeMinFlowSpeed)

        ' FlowSpeed at 100% of output range
        m_RangeMaxFlowSpeed = New ParameterControl
        m_RangeMaxFlowSpeed.ParameterId = FunctionArguments.Item(PARAM_FLOW_SPEED_MAX).ID

        m_RangeMaxFlowSpeed.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxFlowSpeed.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxFlowSpeed.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxFlowSpeed)

        ' Gain at 0% of output range
        m_RangeMinGain = New ParameterControl
        m_RangeMinGain.ParameterId = FunctionArguments.Item(PARAM_GAIN_MIN).ID

        m_RangeMinGain.Location = New System.Drawing.Point(268, 415)
        m_RangeMinGain.Size = New System.Drawing.Size(245, 30)
        m_RangeMinGain.LabelWidth = 100
        Me.Controls.Add(m_RangeMinGain)

        ' Gain at 100% of output range
        m_RangeMaxGain = New ParameterControl
        m_RangeMaxGain.ParameterId = FunctionArguments.Item(PARAM_GAIN_MAX).ID

        m_RangeMaxGain.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxGain.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxGain.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxGain)

        ' SNR at 0% of output range
        m_RangeMinSNR = New ParameterControl
        m_RangeMinSNR.ParameterId = FunctionArguments.Item(PARAM_SNR_MIN).ID

        m_RangeMinSNR.Location = New System.Drawing.Point(268, 415)
        m_RangeMinSNR.Size = New System.Drawing.Size(245, 30)
        m_RangeMinSNR.LabelWidth = 100
        Me.Controls.Add(m_RangeMinSNR)

        ' SNR at 100% of output range
        m_RangeMaxSNR = New ParameterControl
        m_RangeMaxSNR.ParameterId = FunctionArguments.Item(PARAM_SNR_MAX).ID

        m_RangeMaxSNR.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxSNR.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxSNR.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxSNR)

        ' Diag flow speed at 0% of output range
        m_RangeMinDiagFlowSpeed = New ParameterControl
        m_RangeMinDiagFlowSpeed.ParameterId = FunctionArguments.Item(PARAM_DIAG_FLOW_SPEED_MIN).ID

        m_RangeMinDiagFlowSpeed.Location = New System.Drawing.Point(268, 415)
        m_RangeMinDiagFlowSpeed.Size = New System.Drawing.Size(245, 30)
        m_RangeMinDiagFlowSpeed.LabelWidth = 100
        Me.Controls.Add(m_RangeMinDiagFlowSpeed)

        ' Diag flow speed at 100% of output range
        m_RangeMaxDiagFlowSpeed = New ParameterControl
        m_RangeMaxDiagFlowSpeed.ParameterId = FunctionArguments.Item(PARAM_DIAG_FLOW_SPEED_MAX).ID

        m_RangeMaxDiagFlowSpeed.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxDiagFlowSpeed.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxDiagFlowSpeed.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxDiagFlowSpeed)

        ' Diag velocity of sound at 0% of output range
        m_RangeMinDiagVF = New ParameterControl
        m_RangeMinDiagVF.ParameterId = FunctionArguments.Item(PARAM_DIAG_VELOCITY_OF_SOUND_MIN).ID

        m_RangeMinDiagVF.Location = New System.Drawing.Point(268, 415)
        m_RangeMinDiagVF.Size = New System.Drawing.Size(245, 30)
        m_RangeMinDiagVF.LabelWidth = 100
        Me.Controls.Add(m_RangeMinDiagVF)

        ' Diag velocity of sound at 100% of output range
        m_RangeMaxDiagVF = New ParameterControl
        m_RangeMaxDiagVF.ParameterId = FunctionArguments.Item(PARAM_DIAG_VELOCITY_OF_SOUND_MAX).ID

        m_RangeMaxDiagVF.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxDiagVF.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxDiagVF.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxDiagVF)

        ' Diag gain at 0% of output range
        m_RangeMinDiagGain = New ParameterControl
        m_RangeMinDiagGain.ParameterId = FunctionArguments.Item(PARAM_DIAG_GAIN_MIN).ID

        m_RangeMinDiagGain.Location = New System.Drawing.Point(268, 415)
        m_RangeMinDiagGain.Size = New System.Drawing.Size(245, 30)
        m_RangeMinDiagGain.LabelWidth = 100
        Me.Controls.Add(m_RangeMinDiagGain)

        ' Diag gain at 100% of output range
        m_RangeMaxDiagGain = New ParameterControl
        m_RangeMaxDiagGain.ParameterId = FunctionArguments.Item(PARAM_DIAG_GAIN_MAX).ID

        m_RangeMaxDiagGain.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxDiagGain.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxDiagGain.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxDiagGain)

        ' Diag SNR at 0% of output range
        m_RangeMinDiagSNR = New ParameterControl
        m_RangeMinDiagSNR.ParameterId = FunctionArguments.Item(PARAM_DIAG_SNR_MIN).ID

        m_RangeMinDiagSNR.Location = New System.Drawing.Point(268, 415)
        m_RangeMinDiagSNR.Size = New System.Drawing.Size(245, 30)
        m_RangeMinDiagSNR.LabelWidth = 100
        Me.Controls.Add(m_RangeMinDiagSNR)

        ' Diag SNR at 100% of output range
        m_RangeMaxDiagSNR = New ParameterControl
        m_RangeMaxDiagSNR.ParameterId = FunctionArguments.Item(PARAM_DIAG_SNR_MAX).ID

        m_RangeMaxDiagSNR.Location = New System.Drawing.Point(567, 415)
        m_RangeMaxDiagSNR.Size = New System.Drawing.Size(245, 30)
        m_RangeMaxDiagSNR.LabelWidth = 100
        Me.Controls.Add(m_RangeMaxDiagSNR)


        ' The curve fills Panel2. Item(0) is the first control in Panel2's collection, which is
        ' this curve when the designer put nothing in Panel2 before it.
        m_SignalOutputCtrl = New CGDCCurrentOutput
        Me.Panel2.Controls.Add(m_SignalOutputCtrl)
        Me.Panel2.Controls.Item(0).Dock = DockStyle.Fill
        m_SignalOutputCtrl.Dock = DockStyle.Fill

        m_SignalOutputCtrl.Location = New System.Drawing.Point(270, 65)

    End Sub

    ''' <summary>
    ''' Recomputes the whole curve from the current argument values and range control texts, so it
    ''' can run any number of times. Selector values outside the handled cases leave the matching
    ''' curve properties as the previous call set them.
    ''' </summary>
    Private Sub UpdateCtrl()
        ' The headline shows argument 0's Value as text, without translation.
        lbl_Headline.Text = FunctionArguments.Item(PARAM_HEADLINE_TEXT).Value
        lbl_Special_Function.Location = New System.Drawing.Point(340, 385)

        ' Hold the 0% and 100% values of the selected range for the validity check at the end.
        ' Both stay 0 when the device variable selection matches no case, and 0 against 0 counts
        ' as valid.
        Dim l_dTemp As Double
        Dim l_dTemp2 As Double

        ' Any nonzero special-function value shows the label; its position is reset on every call.
        Select Case FunctionArguments.Item(PARAM_SPECIAL_FUNCTION).IntValue
            Case 0
                lbl_Special_Function.Visible = False
            Case Else
                lbl_Special_Function.Visible = True
        End Select

        ' Only option values 0, 1 and 2 are handled. Any other value leaves Current0Percent,
        ' CurrentMin and the two minimum controls' visibility unchanged.
        Select Case FunctionArguments.Item(PARAM_OPTION).IntValue
            Case 0
                ' VB's And evaluates both operands. The HART values are used only when
                ' communication select is 1 and HART enabled is 1; for example, 1 with 0 falls
                ' back to the non-HART values.
                If FunctionArguments.Item(SELECTOR_COMMUNICATION_SELECT).IntValue = 1 And FunctionArguments.Item(SELECTOR_HART_ENABLED).IntValue = 1 Then
                    m_CurrentMinHART.Visible = True
                    m_CurrentMinNonHART.Visible = False

                    ' DoubleValue is scaled by 1000 before it reaches the curve, so 0.004 becomes
                    ' 4.0. Every current below uses the same factor, which keeps the 0%, minimum,
                    ' 100%, maximum and error currents on one scale.
                    m_SignalOutputCtrl.Current0Percent = FunctionArguments.Item(PARAM_CURRENT_MIN_HART).DoubleValue * 1000.0
                    m_SignalOutputCtrl.CurrentMin = FunctionArguments.Item(PARAM_EXT_CURRENT_RANGE_MIN_HART).DoubleValue * 1000.0
                Else
                    m_CurrentMinHART.Visible = False
                    m_CurrentMinNonHART.Visible = True

                    m_SignalOutputCtrl.Current0Percent = FunctionArguments.Item(PARAM_CURRENT_MIN_NON_HART).DoubleValue * 1000.0
                    m_SignalOutputCtrl.CurrentMin = FunctionArguments.Item(PARAM_EXT_CURRENT_RANGE_MIN_NON_HART).DoubleValue * 1000.0
                End If
            ' Option 1 ignores the communication and HART selectors and always uses the non-HART
            ' minimum values.
            Case 1
                m_CurrentMinHART.Visible = False
                m_CurrentMinNonHART.Visible = True

                m_SignalOutputCtrl.Current0Percent = FunctionArguments.Item(PARAM_CURRENT_MIN_NON_HART).DoubleValue * 1000.0
                m_SignalOutputCtrl.CurrentMin = FunctionArguments.Item(PARAM_EXT_CURRENT_RANGE_MIN_NON_HART).DoubleValue * 1000.0
            ' Option 2 follows option 0, but requires communication select 2 instead of 1 before
            ' the HART values are used.
            Case 2
                If FunctionArguments.Item(SELECTOR_COMMUNICATION_SELECT).IntValue = 2 And FunctionArguments.Item(SELECTOR_HART_ENABLED).IntValue = 1 Then
                    m_CurrentMinHART.Visible = True
                    m_CurrentMinNonHART.Visible = False

                    m_SignalOutputCtrl.Current0Percent = FunctionArguments.Item(PARAM_CURRENT_MIN_HART).DoubleValue * 1000.0
                    m_SignalOutputCtrl.CurrentMin = FunctionArguments.Item(PARAM_EXT_CURRENT_RANGE_MIN_HART).DoubleValue * 1000.0
                Else
                    m_CurrentMinHART.Visible = False
                    m_CurrentMinNonHART.Visible = True

                    m_SignalOutputCtrl.Current0Percent = FunctionArguments.Item(PARAM_CURRENT_MIN_NON_HART).DoubleValue * 1000.0
                    m_SignalOutputCtrl.CurrentMin = FunctionArguments.Item(PARAM_EXT_CURRENT_RANGE_MIN_NON_HART).DoubleValue * 1000.0
                End If

        End Select

        ' The 100% current and the upper extended limit are set the same way whatever the option
        ' and HART state.
        m_SignalOutputCtrl.Current100Percent = FunctionArguments.Item(PARAM_CURRENT_MAX).DoubleValue * 1000.0
        m_SignalOutputCtrl.CurrentMax = FunctionArguments.Item(PARAM_EXT_CURRENT_RANGE_MAX).DoubleValue * 1000.0

        ' The tooltips carry the arguments' names, not their values.
        m_SignalOutputCtrl.ToolTipTextErrorCurrent = FunctionArguments.Item(PARAM_ERROR_CURRENT).Name
        m_SignalOutputCtrl.ToolTipTextCurrent0Percent = FunctionArguments.Item(PARAM_CURRENT_MIN_NON_HART).Name
        m_SignalOutputCtrl.ToolTipTextCurrent100Percent = FunctionArguments.Item(PARAM_CURRENT_MAX).Name
        m_SignalOutputCtrl.ErrorCurrent = FunctionArguments.Item(PARAM_ERROR_CURRENT).DoubleValue * 1000.0

        ' Selections 0 to 9 pick range pairs in the same order as indices 7 to 26, two indices per
        ' case. For example, selection 3 uses the flow speed pair at indices 13 and 14, and
        ' selection 9 uses the diag SNR pair at 25 and 26.
        Select Case FunctionArguments.Item(PARAM_DEVICE_VARIABLE_SELECTION).IntValue
            Case 0
                ' Values are parsed from the controls' text, not taken from the arguments, so the
                ' current control text is used on each call. CType throws if the text is still not
                ' numeric after normalization.
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinFV.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxFV.Value), Double)

                ' The x-axis unit comes from the 0% argument of the pair; the 100% argument's unit
                ' is not read.
                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_VOLUME_FLOW_MIN).Unit

                ' The same texts are parsed again, so Value0Percent and Value100Percent equal
                ' l_dTemp and l_dTemp2.
                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinFV.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxFV.Value), Double)
            Case 1
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinVF.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxVF.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_VELOCITY_OF_SOUND_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinVF.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxVF.Value), Double)
            Case 2
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinMF.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxMF.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_MASS_FLOW_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinMF.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxMF.Value), Double)
            Case 3
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinFlowSpeed.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxFlowSpeed.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_FLOW_SPEED_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinFlowSpeed.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxFlowSpeed.Value), Double)
            Case 4
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinGain.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxGain.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_GAIN_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinGain.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxGain.Value), Double)
            Case 5
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinSNR.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxSNR.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_SNR_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinSNR.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxSNR.Value), Double)
            Case 6
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinDiagFlowSpeed.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxDiagFlowSpeed.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_DIAG_FLOW_SPEED_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinDiagFlowSpeed.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxDiagFlowSpeed.Value), Double)
            Case 7
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinDiagVF.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxDiagVF.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_DIAG_VELOCITY_OF_SOUND_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinDiagVF.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxDiagVF.Value), Double)
            Case 8
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinDiagGain.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxDiagGain.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_DIAG_GAIN_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinDiagGain.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxDiagGain.Value), Double)
            Case 9
                l_dTemp = CType(PrepareStringForParsing(m_RangeMinDiagSNR.Value), Double)
                l_dTemp2 = CType(PrepareStringForParsing(m_RangeMaxDiagSNR.Value), Double)

                m_SignalOutputCtrl.XAxisUnit = FunctionArguments.Item(PARAM_DIAG_SNR_MIN).Unit

                m_SignalOutputCtrl.Value0Percent = CType(PrepareStringForParsing(m_RangeMinDiagSNR.Value), Double)
                m_SignalOutputCtrl.Value100Percent = CType(PrepareStringForParsing(m_RangeMaxDiagSNR.Value), Double)
        End Select

        ' Polarity values 0 to 3 map onto the curve's enum. Any other value keeps whatever
        ' polarity the curve already had.
        Select Case FunctionArguments.Item(PARAM_POLARITY).IntValue
            Case 0
                m_SignalOutputCtrl.Polarity = CGDCCurrentOutput.ePolarity.POLARITY_NEG_CURR_2_VOLT
            Case 1
                m_SignalOutputCtrl.Polarity = CGDCCurrentOutput.ePolarity.POLARITY_POS_CURR_20_VOLT
            Case 2
                m_SignalOutputCtrl.Polarity = CGDCCurrentOutput.ePolarity.POLARITY_POS_CURR_2_VOLT
            Case 3
                m_SignalOutputCtrl.Polarity = CGDCCurrentOutput.ePolarity.POLARITY_DISCONTINUED
        End Select

        ' The limitation values, LFC and LFCHyst are passed unscaled, unlike the currents above.
        m_SignalOutputCtrl.RangeMin = FunctionArguments.Item(PARAM_LIMITATION_MIN).DoubleValue
        m_SignalOutputCtrl.RangeMax = FunctionArguments.Item(PARAM_LIMITATION_MAX).DoubleValue
        m_SignalOutputCtrl.LFC = FunctionArguments.Item(PARAM_LFC).DoubleValue
        m_SignalOutputCtrl.LFCHyst = FunctionArguments.Item(PARAM_LFC_HYST).DoubleValue

        ' The comparison is strict, so equal values such as 5 and 5 still show the curve. Only a
        ' 0% value above the 100% value hides the curve and shows Panel1 instead.
        If l_dTemp > l_dTemp2 Then
            m_SignalOutputCtrl.Visible = False
            Panel1.Visible = True
        Else
            m_SignalOutputCtrl.Visible = True
            Panel1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rewrites both comma and dot to the current culture's decimal separator, so the
    ''' culture-dependent CType conversion in UpdateCtrl accepts either style. With ',' as
    ''' separator, '12.5' becomes '12,5'; with '.', '12,5' becomes '12.5'. Text with both
    ''' characters, such as '1,234.5', ends up with two separators.
    ''' </summary>
    Private Function PrepareStringForParsing(ByVal a_str As String) As String
        Dim l_strResult As String = a_str

        ' Nothing is passed through unchanged instead of being dereferenced.
        If Not l_strResult Is Nothing Then
            l_strResult = l_strResult.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            l_strResult = l_strResult.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        End If
        Return l_strResult
    End Function

    ''' <summary>
    ''' Applies the base language first, then the two labels this class owns. MyInitialize calls it
    ''' after the dictionary file is added.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        lbl_InvalidConfiguration.Text = Translator.GetEntry(NAME_INVALID_RANGE_VALUES)
        lbl_Special_Function.Text = Translator.GetEntry(NAME_SPECIAL_FUNCTION_NOT_CONSIDERED)
    End Sub

    ''' <summary>
    ''' Updates the graphical representation when the control is shown
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CSignalOutput_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'update curve
        Me.UpdateCtrl()
    End Sub

    ''' <summary>
    ''' Together with the Load handler, this reruns UpdateCtrl, so the curve is rebuilt from the
    ''' latest arguments and control texts after each external data update.
    ''' </summary>
    Private Sub CSignalOutput_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        'update curve
        Me.UpdateCtrl()
    End Sub

#End Region

End Class
