Imports Microsoft.Win32

Namespace ElraVan.Common
''' <summary>
''' Registry values under full key paths such as HKEY_CURRENT_USER\Software\..., read and written
''' through Microsoft.Win32.Registry.
''' </summary>
Friend NotInheritable Class RegUtilities
    ''' <summary>
    ''' The value as text, or pDefault when the key, the value or the registry can't be read.
    ''' </summary>
    Public Shared Function GetKeyValue(ByVal pKey As String, ByVal pName As String, ByVal pDefault As String) As String
        Try
            Return CStr(If(Registry.GetValue(pKey, pName, pDefault), pDefault))
        Catch ex As Exception
            Return pDefault
        End Try
    End Function

    ''' <summary>
    ''' Creates the key if needed. False when the registry refuses the write.
    ''' </summary>
    Public Shared Function SetKeyValue(ByVal pKey As String, ByVal pName As String, ByVal pValue As String) As Boolean
        Try
            Registry.SetValue(pKey, pName, pValue)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' False when the key does not exist or the registry refuses the change.
    ''' </summary>
    Public Shared Function DeleteKeyValue(ByVal pKey As String, ByVal pName As String) As Boolean
        Try
            Dim lSeparator As Integer = pKey.IndexOf("\"c)
            Dim lHive As RegistryKey = If(pKey.Substring(0, lSeparator) = "HKEY_LOCAL_MACHINE", Registry.LocalMachine, Registry.CurrentUser)
            Using lKey As RegistryKey = lHive.OpenSubKey(pKey.Substring(lSeparator + 1), True)
                lKey.DeleteValue(pName, False)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
