' Creates, writes and reads values under HKEY_LOCAL_MACHINE for COM callers. Each method opens its
' own key, performs one operation, then flushes and closes the key in Finally, so no key stays
' open between calls, and every failure is rethrown.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
<ComClass(CRegistry.ClassId, CRegistry.InterfaceId, CRegistry.EventsId)> _
Public Class CRegistry

#Region "COM GUIDs"
    Public Const ClassId As String = "c706a385-963d-4163-bffa-c5bea3a576d0"
    Public Const InterfaceId As String = "82dac7bc-79fc-49d6-bb76-104974f21325"
    Public Const EventsId As String = "c4dc04c5-73c7-4625-bcf9-0db3a31e4329"
#End Region
    ''' <summary>
    ''' CreateSubKey opens the key if it already exists, so repeated calls are harmless;
    ''' ReadWriteSubTree returns a writable handle.
    ''' </summary>
    Public Function CreateLocalMachineSubKey(ByVal subKey As String) As Boolean
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Try
            key = My.Computer.Registry.LocalMachine.CreateSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            Return True
        Catch ex As Exception
            Throw ex
        Finally
            If key IsNot Nothing Then
                key.Flush()
                key.Close()
            End If
        End Try

    End Function
    Public Function SetLocalMachineNodeValue(ByVal subKey As String, ByVal nodeName As String, ByVal nodeValue As Object) As Boolean
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Try
            ' OpenSubKey returns Nothing for a missing subkey, and SetValue then throws, so the
            ' key must exist before this call.
            key = My.Computer.Registry.LocalMachine.OpenSubKey(subKey, True)
            key.SetValue(nodeName, nodeValue)
            Return True
        Catch ex As Exception
            Throw ex
        Finally
            If key IsNot Nothing Then
                key.Flush()
                key.Close()
            End If
        End Try
    End Function
    Public Function GetLocalMachineNodeValue(ByVal subKey As String, ByVal nodeName As String) As String
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Try
            key = My.Computer.Registry.LocalMachine.OpenSubKey(subKey, False)
            ' A missing key or value throws instead of returning an empty string; numeric values
            ' come back as text, so DWORD 5 becomes "5".
            Dim o As Object = key.GetValue(nodeName)
            Return o.ToString
        Catch ex As Exception
            Throw ex
        Finally
            If key IsNot Nothing Then
                key.Flush()
                key.Close()
            End If
        End Try
    End Function
End Class
