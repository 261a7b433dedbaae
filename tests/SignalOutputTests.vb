Imports FdtFrame
Imports GDC.GUI.Controls
Imports IKS.DTM.PrivateFunctions
Imports PrFunc_ha45d201

Public Class SignalOutputTests
    Implements IDisposable

    ''' <summary>
    ''' This is the position in the argument list where the minimum-current theory writes its option
    ''' value.
    ''' </summary>
    Private Const OPTION_AT As Integer = 37
    ''' <summary>
    ''' xUnit creates a new instance of the test class for each test, so each test starts with the
    ''' arguments as the file holds them, even though Chart changes them in place.
    ''' </summary>
    Private ReadOnly m_args As IFunctionArgument() = LoadArguments("SignalOutput")
    Private m_Form As Form
    Private m_Page As CSignalOutput

    ''' <summary>
    ''' Creates the page with the frame's arguments, changed at the given positions, and shows it.
    ''' </summary>
    Private Function Chart(ParamArray a_Changes As Object()) As CGDCCurrentOutput
        ' a_Changes holds pairs of argument index and new value. For example, Chart(3, 6) sets
        ' m_args(3).Value to "6". An odd count fails at a_Changes(i + 1).
        For i As Integer = 0 To a_Changes.Length - 1 Step 2
            m_args(CInt(a_Changes(i))).Value = CStr(a_Changes(i + 1))
        Next
        ' The environment has no device, so the page is built offline.
        m_Page = New CSignalOutput(m_args, New CAppEnvironment("en", Nothing))
        m_Form = ShowInForm(m_Page)
        ' This gives the first chart found depth-first under the page.
        Return Find(Of CGDCCurrentOutput)(m_Page)
    End Function

    Private Function Text(ByVal a_Name As String) As Label
        ' Find gives Nothing when no label has that name, so a renamed label shows up as a
        ' NullReferenceException in the assertion, not as a failed comparison.
        Return Find(Of Label)(m_Page, a_Name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The null check covers a test that fails before Chart has shown a form.
        m_Form?.Dispose()
    End Sub

    <Fact>
    Public Sub Page_ShowsHeadlineAndTheSelectedVariablesCurrentOutputChart()
        Dim c As CGDCCurrentOutput = Chart()

        Assert.Equal("Current output 1", Text("lbl_Headline").Text)
        Assert.True(c.Visible)
        Assert.False(Find(Of Panel)(m_Page, "Panel1").Visible)
        Assert.False(Text("lbl_Special_Function").Visible)
        ' The currents are compared to 9 decimal places, while the end values below are compared
        ' exactly.
        Assert.Equal(4.0, c.Current0Percent, 9)
        Assert.Equal(20.0, c.Current100Percent, 9)
        Assert.Equal("m3/h", c.XAxisUnit)
        Assert.Equal(0.0, c.Value0Percent)
        Assert.Equal(120.0, c.Value100Percent)
    End Sub

    ''' <summary>
    ''' With the HART flag at 1, the pairs option 0/selector 1 and option 2/selector 2 give 4 mA at
    ''' 0 % and a 3.8 mA minimum. Any other pair, or a HART flag of 0, leaves both at zero.
    ''' </summary>
    <Theory>
    <InlineData(0, 1, 1, 4.0, 3.8)>
    <InlineData(0, 2, 1, 0.0, 0.0)>
    <InlineData(1, 1, 1, 0.0, 0.0)>
    <InlineData(2, 2, 1, 4.0, 3.8)>
    <InlineData(2, 2, 0, 0.0, 0.0)>
    Public Sub MinimumCurrent_ComesFromHartArgumentsOnlyWhenOptionAndSelectorsAgree(ByVal a_Option As Integer, ByVal a_Select As Integer, ByVal a_Hart As Integer, ByVal a_Current0 As Double, ByVal a_CurrentMin As Double)
        ' The option goes to position 37, the selector to position 1 and the HART flag to position
        ' 2.
        Dim c As CGDCCurrentOutput = Chart(OPTION_AT, a_Option, 1, a_Select, 2, a_Hart)

        Assert.Equal(a_Current0, c.Current0Percent, 9)
        Assert.Equal(a_CurrentMin, c.CurrentMin, 9)
    End Sub

    <Fact>
    Public Sub Chart_GetsScaledCurrentsNamesPolarityAndUnscaledLimits()
        Dim c As CGDCCurrentOutput = Chart()

        ' The maximum and error currents are compared with a tolerance. The range and low-flow
        ' values are compared exactly, because the test expects them to pass through unchanged.
        Assert.Equal(20.5, c.CurrentMax, 9)
        Assert.Equal(21.5, c.ErrorCurrent, 9)
        Assert.Equal("Error current", c.ToolTipTextErrorCurrent)
        Assert.Equal("Current at 0 %", c.ToolTipTextCurrent0Percent)
        Assert.Equal("Current at 100 %", c.ToolTipTextCurrent100Percent)
        Assert.Equal(CGDCCurrentOutput.ePolarity.POLARITY_POS_CURR_20_VOLT, c.Polarity)
        Assert.Equal(-10.0, c.RangeMin)
        Assert.Equal(110.0, c.RangeMax)
        Assert.Equal(1.5, c.LFC)
        Assert.Equal(0.5, c.LFCHyst)
    End Sub

    ''' <summary>
    ''' The value at position 3 selects the device variable. Each row gives the unit and the 0 % and
    ''' 100 % values that the chart's axis should show.
    ''' </summary>
    <Theory>
    <InlineData(1, "m/s", 1000.0, 2000.0)>
    <InlineData(6, "m/s", 0.0, 12.0)>
    <InlineData(7, "m/s", 900.0, 1900.0)>
    <InlineData(8, "dB", 10.0, 90.0)>
    Public Sub DeviceVariableSelection_DrawsThatVariablesRangeWithItsUnit(ByVal a_Selection As Integer, ByVal a_Unit As String, ByVal a_Value0 As Double, ByVal a_Value100 As Double)
        Dim c As CGDCCurrentOutput = Chart(3, a_Selection)

        Assert.Equal(a_Unit, c.XAxisUnit)
        Assert.Equal(a_Value0, c.Value0Percent)
        Assert.Equal(a_Value100, c.Value100Percent)
    End Sub

    <Fact>
    Public Sub ZeroPercentAboveHundredPercent_HidesTheChartAndShowsTheInvalidRangeText()
        ' Position 7 holds the value at 0 %. With the file's 100 % value of 120 (see the first
        ' test), 120.5 is above it, which makes the range invalid.
        Dim c As CGDCCurrentOutput = Chart(7, "120.5")

        Assert.False(c.Visible)
        Assert.True(Find(Of Panel)(m_Page, "Panel1").Visible)
        Assert.Equal("Invalid range: the value at 0 % is above the value at 100 %.", Text("lbl_InvalidConfiguration").Text)

        ' 120 equals the value at 100 %. The test expects equal ends to count as valid, so only a
        ' 0 % value above the 100 % value hides the chart.
        m_args(7).Value = "120"
        ' This is the call CFrameForm.Page_UpdateData makes on every page once any page has
        ' changed its data.
        m_Page.UpdateDataToExternalControl(m_args, m_Page.AppEnvironment)
        Assert.True(c.Visible)
        Assert.False(Find(Of Panel)(m_Page, "Panel1").Visible)
    End Sub

    <Fact>
    Public Sub SpecialFunction_ShowsTheWarning()
        ' A value of 2 at position 36 turns on the special-function warning.
        Chart(36, 2)

        Assert.True(Text("lbl_Special_Function").Visible)
    End Sub

    <Fact>
    Public Sub SetLanguage_RetextsBothWarningsInGerman()
        Chart()
        ' With the default arguments both warnings are hidden. The test therefore expects
        ' SetLanguage to retext hidden labels as well.
        m_Page.SetLanguage("de")

        Assert.Equal("Ungültiger Bereich: der Wert bei 0 % liegt über dem Wert bei 100 %.", Text("lbl_InvalidConfiguration").Text)
        Assert.Equal("Eine Sonderfunktion ist aktiv; die Kennlinie berücksichtigt sie nicht.", Text("lbl_Special_Function").Text)
    End Sub

    <Fact>
    Public Sub ExternalDataUpdate_RedrawsTheChartWithTheNewRange()
        Dim c As CGDCCurrentOutput = Chart()
        ' Positions 7 and 8 hold the values at 0 % and 100 %.
        m_args(7).Value = "10"
        m_args(8).Value = "250"

        m_Page.UpdateDataToExternalControl(m_args, m_Page.AppEnvironment)

        Assert.Equal(10.0, c.Value0Percent)
        Assert.Equal(250.0, c.Value100Percent)
    End Sub

End Class
