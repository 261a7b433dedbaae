Imports IKS.DTM.FDT.Runtime
Imports DtmMainLib.DtmMain
Imports System.IO
''' <summary>
''' COM identity comes from the constants below, so changing them leaves earlier registrations
''' pointing at ids that no longer exist.
''' </summary>
<System.CLSCompliantAttribute(False)> _
<Microsoft.VisualBasic.ComClass(CDtmMain.ClassId, CDtmMain.InterfaceId, CDtmMain.EventsId), _
    System.Runtime.InteropServices.ProgId(CDtmMain.ProgIdId), _
    System.Runtime.InteropServices.ComVisible(True)> _
Public Class CDtmMain
    Inherits DtmMainLib.DtmMain.CDtmMainPrototypeHART

#Region " COM Registration "

    ' This GUID will uniquely identify the class for the COM system
    Public Const ClassId As String = "FE8416DA-1C6F-4691-A8E8-952194861843"
    Public Const InterfaceId As String = "0CC7E07C-683D-4C3E-94F3-503576C7D6C5"
    Public Const EventsId As String = "1811F36D-1851-46A0-86DD-A6B63DA0664E"
    Public Const ProgIdId As String = "ha45d201_1_00.CDtmMain"

#End Region

    Public Sub New()
        MyBase.New(GetInstallationPath(), False)
    End Sub

    ''' <summary>
    ''' Shared because it runs as an argument to MyBase.New, before the instance exists.
    ''' </summary>
    Private Shared Function GetInstallationPath() As String
        ' Determine the installation directory of the application
        ' this offers the possibility to install all files in a subdirectory
        ' e.g. C:\Program Files\FDT\DTMs\ha45d201_1_00

        ' setup the path to the installation folder
        Dim asmURI As Uri = New Uri( _
          System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Assembly.CodeBase)
        ' LocalPath turns the CodeBase file URI into a file system path, and GetDirectoryName
        ' drops the assembly's file name.
        Return Path.GetDirectoryName(asmURI.LocalPath)
    End Function

    Public Overrides Sub AboutDialog()
        ' show an About dialog with version information
        Dim msg As String = "Fabrikam DTM Version: "

        ' check for availabilty of context
        If (Not RTContext Is Nothing) Then
            ' get the version info from the assembly manifest
            ' call GetAssembly on a type and not the current instance
            ' otherwise the version of the calling assembly would be
            ' determined if this method is in a base type containing this code
            Dim vers As System.Version = System.Reflection.Assembly.GetAssembly(Me.GetType()).GetName().Version
            If Not vers Is Nothing Then
                msg &= String.Format("{0}.{1}.{2}.{3}", _
                    vers.Major, vers.Minor, vers.Build, vers.Revision)
            Else
                msg &= "not yet accessible"
            End If
        End If

        MessageBox.Show(msg, "About Fabrikam DTM")
    End Sub

End Class
