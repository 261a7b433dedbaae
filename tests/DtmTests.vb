Imports System.IO
Imports ha45d201_1_00
Imports IKS.DTM.FDT.Runtime
Imports Microsoft.Win32

Public Class DtmTests

    <Fact>
    Public Sub RegisterFunction_MarksTheControlAsHartDtm_UnregisterFunctionRemovesIt()
        Dim t As Type = GetType(CDtmGUIControl)
        ' The key name is built the way CRTRegisterServices.KeyName builds it in the run-time
        ' stub: the type's GUID, upper-case and in braces, under CLSID.
        Dim keyName As String = "CLSID\{" & t.GUID.ToString().ToUpperInvariant() & "}"

        CDtmGUIControl.RegisterFunction(t)
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(keyName)
            Assert.Equal("HART", key.GetValue("Protocol"))
            Assert.Equal("ha45d201_1_00.CDtmGUIControl", key.GetValue("ProgId"))
            Assert.Equal(t.Assembly.FullName, key.GetValue("Assembly"))
        End Using

        CDtmGUIControl.UnregisterFunction(t)
        ' Null means the whole key is gone, not only its three values. The run-time stub's
        ' Unregister deletes the key only when it holds no other values or subkeys.
        Assert.Null(Registry.ClassesRoot.OpenSubKey(keyName))
    End Sub

    <Fact>
    Public Sub CreateObject_GivesTheDtmWithTheFolderOfItsAssembly()
        Dim dtm As Object = CreateObject("ha45d201_1_00.CDtmMain")

        Assert.IsType(Of CDtmMain)(dtm)
        ' The expected path is the test's base directory made absolute, with no trailing
        ' separator.
        Assert.Equal(Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory).TrimEnd(Path.DirectorySeparatorChar), dtm.InstallationPath)
    End Sub

    <Fact>
    Public Sub AboutDialog_ShowsTheVersionOnlyOnceTheDtmHasItsContext()
        Dim dtm As New CDtmMain()
        ' Before SetRTContext, the text ends right after "Version: " and has no version number.
        Assert.Equal("Fabrikam DTM Version: ", ReadMessageBox(AddressOf dtm.AboutDialog))

        dtm.SetRTContext(New CRTContext())
        Assert.Equal("Fabrikam DTM Version: 1.0.0.0", ReadMessageBox(AddressOf dtm.AboutDialog))
    End Sub

    <Fact>
    Public Sub CreateObject_GivesTheUserInterfaceControlAtItsDesignedSize()
        Dim gui As Control = CType(CreateObject("ha45d201_1_00.CDtmGUIControl"), Control)
        Using form As Form = ShowInForm(gui)
            Assert.True(gui.Visible)
            ' ShowInForm neither docks nor resizes the control, so the control keeps its designed
            ' size even though it is taller than the form's 600-pixel client area.
            Assert.Equal(New Size(776, 640), gui.Size)
            Assert.Equal(GetType(CDtmGUIControl).Assembly.FullName, CType(gui, CDtmGUIControl).AssemblyName)
        End Using
    End Sub

End Class
