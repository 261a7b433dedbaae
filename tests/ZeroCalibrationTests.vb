Imports FdtFrame
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls
Imports PrFunc_ha45d201

''' <summary>
''' Drives the zero-calibration method, created by reflection as the framework does, against the
''' HART device stand-in.
''' </summary>
Public Class ZeroCalibrationTests
    Implements IDisposable

    ''' <summary>
    ''' This is the item the editor writes. The tests expect the device to start with "3" for it.
    ''' </summary>
    Private Const ITEM_VALUE As String = "2249_32"
    ''' <summary>
    ''' This control-table row replaces a row of the first table in one test and serves as the edit
    ''' row of the appended second table in another.
    ''' </summary>
    Private Const ROW_EDIT As String = "H01;LBL_EditZeroOffset;2249_32;2249_32;;;1"
    ''' <summary>
    ''' Not ReadOnly, because AddSecondTable replaces the array with a longer one. Tests change it
    ''' before Start, since Start builds both the device and the page from it.
    ''' </summary>
    Private m_args As IFunctionArgument() = LoadArguments("ZeroCalibration")
    Private m_Device As CHartDevice
    Private m_Form As Form
    Private m_Page As CJaldetoAuxGUIMethod

    Private Sub Start(Optional ByVal a_Online As Boolean = True)
        ' CHartDevice copies the values of the arguments that name a communication item when it is
        ' built. Later changes to m_Args do not reach the device.
        m_Device = New CHartDevice(m_args)
        Dim method As Type = GetType(CSignalOutput).Assembly.GetType("PrFunc_ha45d201.Methods.CZeroCalibration")
        ' The page is created by reflection with the arguments and the environment as constructor
        ' arguments, the same way CFrameForm.AddPage creates pages. An offline test gives the
        ' environment no device.
        m_Page = CType(Activator.CreateInstance(method, New Object() {m_args, New CAppEnvironment("en", If(a_Online, m_Device, Nothing))}), CJaldetoAuxGUIMethod)
        m_Form = ShowInForm(m_Page)
    End Sub

    Private ReadOnly Property Bar As CJaldetoProgressBar
        Get
            Return Find(Of CJaldetoProgressBar)(m_Page)
        End Get
    End Property

    Private ReadOnly Property Editor As CParameterControl
        Get
            ' These private fields are read by name, so renaming them in the page breaks these
            ' tests only at run time.
            Return Field(Of CParameterControl)(m_Page, "m_Editor")
        End Get
    End Property

    Private ReadOnly Property Selection As CSelectionControl
        Get
            Return Field(Of CSelectionControl)(m_Page, "m_SelectionCtrl")
        End Get
    End Property

    Private ReadOnly Property Message As String
        Get
            ' The text sits on the label's first child control.
            Return Field(Of CJaldetoLabel)(m_Page, "m_Message").Controls(0).Text
        End Get
    End Property

    ''' <summary>Chooses entry a_Choice of the listed functions and runs it.</summary>
    Private Sub Run(ByVal a_Choice As Integer)
        ' The first Next shows the function list and the second runs the chosen entry. Per the
        ' list checked in the first test, 0 is edit, 1 is reset and 2 is measure.
        Bar.NextButton.PerformClick()
        Selection.ComboBox.SelectedIndex = a_Choice
        Bar.NextButton.PerformClick()
    End Sub

    ''' <summary>Appends a second control table: its caption row, then the edit row.</summary>
    Private Sub AddSecondTable()
        ' Appends three arguments with IDs ZC_TABLE_2_0 to ZC_TABLE_2_2: the table marker, the
        ' caption row and ROW_EDIT. They name no communication item, so the device holds no value
        ' for them.
        m_args = m_args.Concat({"CTRL_TABLE_02", "H00;LBL_ZeroFunction;;;;;1", ROW_EDIT}.Select(
            Function(v, i) CType(New CFunctionArgument("ZC_TABLE_2_" & i, "Control table", v, "", ""), IFunctionArgument))).ToArray()
    End Sub

    Private Sub TypeIntoEditor(ByVal a_Text As String)
        ' Setting Text raises TextChanged, so the editor reacts as if the text had been typed.
        Find(Of TextBox)(Editor).Text = a_Text
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form?.Dispose()
    End Sub

    <Fact>
    Public Sub EditedValue_IsWrittenToTheDevice()
        Start()
        Bar.NextButton.PerformClick()
        Assert.True(Selection.Visible)
        Assert.Equal("Function", Selection.Caption.Text)
        Assert.Equal({"Edit the zero offset", "Reset the zero offsets to their defaults", "Measure the zero point"}, Selection.ComboBox.Items.Cast(Of String)())

        Bar.NextButton.PerformClick()
        Assert.True(Editor.Visible)
        Assert.Equal("3", Editor.Value)
        Assert.Equal("Check the value; Next writes it to the device.", Message)

        TypeIntoEditor("4.25")
        Bar.NextButton.PerformClick()
        PumpUntil(Function() m_Device(ITEM_VALUE) = "4.25")
        ' The page also puts the written value into argument 1.
        Assert.Equal("4.25", m_args(1).Value)
        Assert.Equal("The value has been written. Press Next to finish.", Message)
    End Sub

    <Fact>
    Public Sub ResetToDefaults_WritesTheThreeDefaultsIntoTheZeroOffsets()
        Start()
        Run(1)

        ' The test waits for the last of the three writes and for the page to close the
        ' connection. Connected turns false only in closeConnection.
        PumpUntil(Function() m_Device("2671_32") = "0.7" AndAlso Not m_Device.Connected)
        Assert.Equal({"0.5", "0.6"}, {m_Device("2159_32"), m_Device("2415_32")})
        ' State equal to Steps means the wizard has reached its last step.
        Assert.Equal(Bar.Steps, Bar.State)
    End Sub

    <Fact>
    Public Sub Measurement_PollsTheStateByteThenPutsTheResultIntoTheEditor()
        Start()
        ' This is 5 x 100 ms = 500 ms. Reading 2249_12 answers code 13 and clears bit &H40 of the
        ' state byte. The first read after 500 ms sets the bit again and copies the value of
        ' 2249_12 into CALIB_STAT.
        m_Device.MeasuringTime = 5
        Dim progress As ProgressBar = Field(Of ProgressBar)(m_Page, "m_ProgressCtrl")
        Run(2)

        PumpUntil(Function() progress.Visible)
        ' While the progress bar shows, the measured bit must still be clear.
        Assert.Equal(0, CInt(m_Device("_STATE_BYTE")) And &H40)
        PumpUntil(Function() Editor.Visible)
        Assert.False(progress.Visible)
        ' 12 is the value the device holds for 2249_12.
        Assert.Equal("12", Editor.Value)

        Bar.NextButton.PerformClick()
        PumpUntil(Function() m_Device(ITEM_VALUE) = "12")
    End Sub

    <Fact>
    Public Sub MeasurementWithoutMeasuringTime_PutsTheResultIntoTheEditorAtOnce()
        Start()
        m_Device.MeasuringTime = 0
        Run(2)

        PumpUntil(Function() Editor.Visible)
        Assert.Equal("12", Editor.Value)
        Assert.False(Field(Of ProgressBar)(m_Page, "m_ProgressCtrl").Visible)
    End Sub

    <Fact>
    Public Sub MeasurementWithAVeryLongMeasuringTime_CapsTheProgressScale()
        Start()
        ' This is 2200 x 100 ms = 220 s, far past PumpUntil's 15 s. The test expects the progress
        ' scale's maximum to be Integer.MaxValue at this time.
        m_Device.MeasuringTime = 2200
        Dim progress As ProgressBar = Field(Of ProgressBar)(m_Page, "m_ProgressCtrl")
        Run(2)

        PumpUntil(Function() progress.Visible)
        Assert.Equal(Integer.MaxValue, progress.Maximum)
        m_Device("_STATE_BYTE") = "64"
        PumpUntil(Function() Editor.Visible)
    End Sub

    <Fact>
    Public Sub MeasurementThatStartsTheSecondTable_GoesOnToItsRowWhichWritesTheResult()
        ' Argument 8 becomes a measure row in the first table, and the second table is appended
        ' after it. With a measuring time of 0, the run stops at state 3, and the next Next shows
        ' the second table's edit row holding the measured 12.
        m_args(8).Value = "H17;LBL_MeasureZeroPoint;2249_12;2249_32;;;1"
        AddSecondTable()
        Start()
        m_Device.MeasuringTime = 0
        Run(2)

        ' Device replies arrive on timer ticks, so Next turns enabled only after them.
        PumpUntil(Function() Bar.NextButton.Enabled)
        Assert.Equal(3, Bar.State)
        Bar.NextButton.PerformClick()
        Assert.True(Editor.Visible)
        Assert.Equal("12", Editor.Value)
        Bar.NextButton.PerformClick()
        PumpUntil(Function() m_Device(ITEM_VALUE) = "12")
    End Sub

    <Fact>
    Public Sub SingleRowFirstTableWithoutQuickSuccession_TakesTheReadStep()
        ' Arguments 5 to 7 become a single measure row, the second table's marker and its caption.
        ' The first table thus has one row, and one Next should already connect and wait for the
        ' device.
        m_args(5).Value = "H10;LBL_MeasureZeroPoint;2249_12;2249_32;;;1"
        m_args(6).Value = "CTRL_TABLE_02"
        m_args(7).Value = "H00;LBL_ZeroFunction;;;;;1"
        Start()
        Bar.NextButton.PerformClick()

        Assert.Equal("Please wait while the device carries out the function.", Message)
        Assert.True(m_Device.Connected)
    End Sub

    <Fact>
    Public Sub EditListedBelowAnotherFunction_ShowsTheEditorOnTheFirstRun()
        ' The row at position 7 moves to position 6 and ROW_EDIT takes its place, so edit is
        ' listed below the other function and Run(1) chooses it.
        m_args(6).Value = m_args(7).Value
        m_args(7).Value = ROW_EDIT
        Start()
        Run(1)

        Assert.True(Editor.Visible)
        Assert.Equal("Check the value; Next writes it to the device.", Message)
    End Sub

    <Fact>
    Public Sub TextThatIsNoNumber_IsNotWrittenAndDisablesNextUntilANumberIsTyped()
        Start()
        Run(0)
        TypeIntoEditor("zero")
        Bar.NextButton.PerformClick()

        ' "zero" is not a number, so nothing is written and the device keeps "3". Typing a number
        ' enables Next again without another click.
        Assert.Equal(CParameterControl.e_DataState.BadValue, Editor.DataState)
        Assert.Equal("The value is invalid. Enter a number.", Message)
        Assert.False(Bar.NextButton.Enabled)
        Assert.Equal("3", m_Device(ITEM_VALUE))

        TypeIntoEditor("7")
        Assert.True(Bar.NextButton.Enabled)
        Bar.NextButton.PerformClick()
        PumpUntil(Function() m_Device(ITEM_VALUE) = "7")
        Assert.Equal("The value has been written. Press Next to finish.", Message)
    End Sub

    <Fact>
    Public Sub Cancel_BringsTheWizardBackToItsStart()
        Start()
        Bar.NextButton.PerformClick()
        ' Cancel comes after the first Next, when the function list is showing.
        Bar.CancelButton.PerformClick()

        Assert.Equal(0, Bar.State)
        Assert.False(Selection.Visible)
        Assert.Equal("Press Next to start.", Message)
    End Sub

    <Fact>
    Public Sub WithoutChannel_ThePageIsDisabledAndARunSaysThereIsNoConnection()
        Start(a_Online:=False)
        ' Without a device the page is created disabled. The test enables it to reach the run and
        ' expects a message box while the state stays at 0.
        Assert.False(m_Page.Enabled)

        m_Page.Enabled = True
        Assert.Equal("No connection to the device has been established.", ReadMessageBox(Sub() Run(1)))
        Assert.Equal(0, Bar.State)
    End Sub

    <Fact>
    Public Sub DeviceErrorReply_IsShownWithItemAndResponseCode()
        Start()
        m_Page.FunctionArguments(1) = New CFunctionArgument("ZC_UNKNOWN", "Unknown", "3", "mm/s", "9999_99")
        Run(0)

        Dim text As String = ReadMessageBox(Sub() Bar.NextButton.PerformClick())
        Assert.Contains("Error reading/writing 9999_99", text)
        Assert.Contains("Response Code: 2", text)
    End Sub

    <Fact>
    Public Sub ConversionArgumentWithId_ShowsTheValueThroughTemperatureConversion()
        m_args(1).Value = "20"
        ' The stub's TemperatureConversion shows 20 °C as 20 x 1.8 + 32 = 68 °F. The typed 77 °F
        ' goes back as (77 - 32) / 1.8 = 25 °C.
        m_args(4) = New CFunctionArgument("ZC_UNIT", "Conversion", "F", "", "")
        Start()
        Run(0)
        Assert.Equal("68", Find(Of TextBox)(Editor).Text)

        TypeIntoEditor("77")
        Bar.NextButton.PerformClick()
        PumpUntil(Function() m_Device(ITEM_VALUE) = "25")
    End Sub

    <Fact>
    Public Sub SetLanguage_RetextsHeadlineChoicesAndMessage()
        Start()
        Bar.NextButton.PerformClick()
        m_Page.SetLanguage("de")

        ' Single throws unless the headline is the only Label placed directly on the page.
        Assert.Equal("Nullpunktkalibrierung", m_Page.Controls.OfType(Of Label)().Single().Text)
        Assert.Equal("Funktion", Selection.Caption.Text)
        ' Entry 2 is the measure function.
        Assert.Equal("Nullpunkt messen", Selection.ComboBox.Items(2))
        Assert.Equal("Funktion wählen, dann Weiter drücken.", Message)
    End Sub

End Class
