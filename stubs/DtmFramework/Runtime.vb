' Stand-in for the DTM framework library: the FDT run-time part (registration, the frame's context).
Imports Microsoft.Win32

Namespace IKS.DTM.FDT.Runtime

    ''' <summary>
    ''' The context that the frame application hands the DTM once it has created it.
    ''' </summary>
    Public Class CRTContext
    End Class

    ''' <summary>
    ''' Writes and removes the registry entries that mark a type as a DTM for a protocol.
    ''' </summary>
    Public Class CRTRegisterServices

        Public Enum RTCommProtocolId
            HART
        End Enum

        Private Shared ReadOnly s_Values As String() = {"ProgId", "Protocol", "Assembly"}

        Private Shared Function KeyName(ByVal t As Type) As String
            Return "CLSID\{" & t.GUID.ToString().ToUpperInvariant() & "}"
        End Function

        Public Shared Sub Register(ByVal t As Type, ByVal p As RTCommProtocolId)
            Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(KeyName(t))
                key.SetValue(s_Values(0), System.Runtime.InteropServices.Marshal.GenerateProgIdForType(t))
                key.SetValue(s_Values(1), p.ToString())
                key.SetValue(s_Values(2), t.Assembly.FullName)
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the values that Register wrote, and the key when nothing else is left in it.
        ''' </summary>
        Public Shared Sub Unregister(ByVal t As Type)
            Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(KeyName(t), True)
                If key Is Nothing Then Return
                For Each name As String In s_Values
                    key.DeleteValue(name, False)
                Next
                If key.ValueCount > 0 OrElse key.SubKeyCount > 0 Then Return
            End Using
            Registry.ClassesRoot.DeleteSubKey(KeyName(t), False)
        End Sub

    End Class

End Namespace
