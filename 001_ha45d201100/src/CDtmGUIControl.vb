' Exposes a GUI control to COM and, when COM registers or unregisters the class, adds or removes
' its FDT runtime registration as a HART-protocol DTM.
Imports IKS.DTM.FDT.Runtime

<System.CLSCompliantAttribute(False), Microsoft.VisualBasic.ComClass(CDtmGUIControl.ClassId, CDtmGUIControl.InterfaceId, CDtmGUIControl.EventsId), _
    System.Runtime.InteropServices.ProgId(CDtmGUIControl.ProgIdId), _
    System.Runtime.InteropServices.ComVisible(True)> _
Partial Public Class CDtmGUIControl
    Inherits DtmMainLib.GUI.CJaldetoActiveXInterface

#Region " COM Registration "

    ' These routines perform the additional COM registration needed by FDT DTMs

    ' This GUID will uniquely identify the class for the COM system
    Public Const ClassId As String = "077ACC77-1680-4AE4-A5B4-AAAA070C81E4"
    Public Const InterfaceId As String = "899F2FAF-EDE8-4A13-9570-465C7023B61E"
    Public Const EventsId As String = "4160C227-CF35-4A46-9EF1-CD5AB6A22B0C"
    Public Const ProgIdId As String = "ha45d201_1_00.CDtmGUIControl"

    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        ' Runs during COM registration of this type and adds the FDT-specific entries, tagging the
        ' DTM with the HART communication protocol.
        CRTRegisterServices.Register(t, CRTRegisterServices.RTCommProtocolId.HART)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        ' Undoes the FDT registration that RegisterFunction made for the same type.
        CRTRegisterServices.Unregister(t)
    End Sub

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property AssemblyName() As String
        Get
            ' Returns the full display name of the assembly containing this code, including its
            ' version and culture.
            Return System.Reflection.Assembly.GetExecutingAssembly().ToString()
        End Get
    End Property
End Class
