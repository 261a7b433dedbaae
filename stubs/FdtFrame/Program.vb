' Stand-in for the FDT frame application: the program's start. It registers the DTM as COM
' registration would, or opens a window that creates the DTM, hands it its context and shows the
' DTM's user-interface control with its pages, talking to the HART device stand-in.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public Module Program

    Friend Const DTM_ASSEMBLY As String = "ha45d201100"
    Friend Const PAGES_ASSEMBLY As String = "PrFuncha45d201"

    ''' <summary>
    ''' --register / --unregister: run the DTM's COM registration functions and list the HART DTMs.
    ''' Otherwise open the frame window; --offline: no device, --language de: German.
    ''' </summary>
    <STAThread()>
    Public Function Main(ByVal a_args As String()) As Integer
        If a_args.Contains("--register") OrElse a_args.Contains("--unregister") Then
            Register(a_args.Contains("--register"))
            Return 0
        End If
        Dim languageAt As Integer = Array.IndexOf(a_args, "--language")
        Dim language As String = If(languageAt >= 0 AndAlso languageAt + 1 < a_args.Length, a_args(languageAt + 1), "en")
        Application.EnableVisualStyles()
        Application.Run(New CFrameForm(language, Not a_args.Contains("--offline")))
        Return 0
    End Function

    Friend Function LoadAssembly(ByVal a_Name As String) As Assembly
        Return Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, a_Name & ".dll"))
    End Function

    Private Sub Register(ByVal a_Register As Boolean)
        Dim attribute As Type = If(a_Register, GetType(ComRegisterFunctionAttribute), GetType(ComUnregisterFunctionAttribute))
        For Each t As Type In LoadAssembly(DTM_ASSEMBLY).GetTypes()
            For Each method As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                If method.IsDefined(attribute, False) Then method.Invoke(Nothing, New Object() {t})
            Next
        Next
        Dim found As Integer = 0
        Using clsid As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID")
            For Each name As String In If(clsid Is Nothing, New String() {}, clsid.GetSubKeyNames())
                Using key As RegistryKey = clsid.OpenSubKey(name)
                    If CStr(key.GetValue("Protocol")) <> "HART" Then Continue For
                    Console.WriteLine("HART DTM {0}  ProgId {1}  Assembly {2}", name, key.GetValue("ProgId"), key.GetValue("Assembly"))
                    found += 1
                End Using
            Next
        End Using
        If found = 0 Then Console.WriteLine("No HART DTM entries in the registry.")
    End Sub

End Module
