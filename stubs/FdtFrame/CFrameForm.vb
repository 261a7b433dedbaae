' Part of the FDT frame stand-in: the frame's window with the DTM, its pages and the device.
Imports IKS.DTM.FDT.Runtime
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI

Public Class CFrameForm
    Inherits Form

    Private ReadOnly m_Environment As CAppEnvironment
    Private ReadOnly m_Dtm As Object
    Private ReadOnly m_Pages As New Dictionary(Of CJaldetoAuxPrivateGUI, IFunctionArgument())

    Public Sub New(ByVal a_Language As String, ByVal a_Online As Boolean)
        Text = "FDT frame"
        ClientSize = New Size(900, 600)
        Dim signalOutput As IFunctionArgument() = LoadArguments("SignalOutput")
        Dim zeroCalibration As IFunctionArgument() = LoadArguments("ZeroCalibration")
        m_Environment = New CAppEnvironment(a_Language, If(a_Online, New CHartDevice(signalOutput.Concat(zeroCalibration)), Nothing))

        ' The frame loads the DTM's files, then creates the DTM by ProgId and hands it its context.
        LoadAssembly(DTM_ASSEMBLY)
        Dim pages As Reflection.Assembly = LoadAssembly(PAGES_ASSEMBLY)
        m_Dtm = CreateObject("ha45d201_1_00.CDtmMain")
        m_Dtm.SetRTContext(New CRTContext())

        Dim gui As Control = CType(CreateObject("ha45d201_1_00.CDtmGUIControl"), Control)
        gui.Dock = DockStyle.Fill
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        gui.Controls.Add(tabs)
        AddPage(tabs, "Signal output", pages.GetType("PrFunc_ha45d201.CSignalOutput"), signalOutput)
        AddPage(tabs, "Zero calibration", pages.GetType("PrFunc_ha45d201.Methods.CZeroCalibration"), zeroCalibration)

        Dim menu As New MenuStrip
        menu.Items.Add("About", Nothing, Sub() m_Dtm.AboutDialog())
        Dim languages As New ToolStripMenuItem("Language")
        languages.DropDownItems.Add("English", Nothing, Sub() SetLanguage("en"))
        languages.DropDownItems.Add("Deutsch", Nothing, Sub() SetLanguage("de"))
        menu.Items.Add(languages)
        Controls.Add(gui)
        Controls.Add(menu)
        MainMenuStrip = menu
    End Sub

    Private Sub AddPage(ByVal a_Tabs As TabControl, ByVal a_Caption As String, ByVal a_Type As Type, ByVal a_args As IFunctionArgument())
        Dim page As CJaldetoAuxPrivateGUI = CType(Activator.CreateInstance(a_Type, New Object() {a_args, m_Environment}), CJaldetoAuxPrivateGUI)
        page.Dock = DockStyle.Fill
        AddHandler page.UpdateData, AddressOf Page_UpdateData
        m_Pages.Add(page, a_args)
        Dim tab As New TabPage(a_Caption)
        tab.Controls.Add(page)
        a_Tabs.TabPages.Add(tab)
    End Sub

    Private Sub SetLanguage(ByVal a_Language As String)
        For Each page As CJaldetoAuxPrivateGUI In m_Pages.Keys
            page.SetLanguage(a_Language)
        Next
    End Sub

    ''' <summary>
    ''' A page changed its data: take it from that page, then hand every page its current data.
    ''' </summary>
    Private Sub Page_UpdateData(ByVal sender As CJaldetoAuxPrivateGUI)
        sender.UpdateDataFromExternalControl(m_Pages(sender), m_Environment)
        For Each page As KeyValuePair(Of CJaldetoAuxPrivateGUI, IFunctionArgument()) In m_Pages
            page.Key.UpdateDataToExternalControl(page.Value, m_Environment)
        Next
    End Sub

End Class
