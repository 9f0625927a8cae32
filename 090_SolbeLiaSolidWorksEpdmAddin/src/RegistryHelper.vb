''' <summary>
''' Opens registry subkeys and reads or writes string values, turning every failure in these methods
''' into a RegistryHelperException whose message names the key and carries the underlying error
''' text. The public GetRegistryKey looks under the current user first and falls back to the local
''' machine. The key it returns is then passed to ReadRegistryValue or WriteRegistryValue.
''' </summary>
Public Class RegistryHelper

    Public Const SERVICE_SUB_KEY_NAME As String = "Software\Garneria Software\ObveVik 6\Service"

    Private Shared Function GetRegistryKey(subkeyName As String, ByVal root As Microsoft.Win32.RegistryKey, Optional writeAccess As Boolean = False) As Microsoft.Win32.RegistryKey
        Dim subKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            If writeAccess Then
                subKey = root.OpenSubKey(subkeyName, True)
            Else
                subKey = root.OpenSubKey(subkeyName)
            End If
            ' OpenSubKey returns Nothing instead of throwing when the subkey does not exist.
            If subKey Is Nothing Then
                Dim message As New Text.StringBuilder()
                message.AppendLine(String.Format("Could not read registry key: {0}\{1}", "HKEY_CURRENT_USER", subkeyName))
                Throw New RegistryHelperException(message.ToString())
            End If
        Catch ex As Exception
            Dim message As New System.Text.StringBuilder()
            message.AppendLine(String.Format("Exception while reading registry key: {0}\{1}", "HKEY_CURRENT_USER", subkeyName))
            message.AppendLine(ex.Message)
            Throw New RegistryHelperException(message.ToString())
        End Try
        Return subKey
    End Function

    Public Shared Function GetRegistryKey(subkeyName As String, Optional writeAccess As Boolean = False) As Microsoft.Win32.RegistryKey
        Dim subKey As Microsoft.Win32.RegistryKey
        Try
            subKey = GetRegistryKey(subkeyName, Microsoft.Win32.Registry.CurrentUser, writeAccess)
        Catch ex As RegistryHelperException
            ' The fallback always opens read-only, so a caller asking for write access may get a
            ' key that refuses SetValue. If this attempt also fails, its exception reaches the
            ' caller.
            subKey = GetRegistryKey(subkeyName, Microsoft.Win32.Registry.LocalMachine, False)
        End Try
        Return subKey
    End Function

    Public Shared Sub WriteRegistryValue(subKey As Microsoft.Win32.RegistryKey, valueName As String, value As String)
        Try
            ' SetValue stores the text as a string value and needs a key opened with write access.
            subKey.SetValue(valueName, value)
        Catch ex As Exception
            Dim message As New System.Text.StringBuilder()
            message.AppendLine(String.Format("Exception while writing registry value: {0}\{1}\{2}", "HKEY_CURRENT_USER", subKey, valueName))
            message.AppendLine(ex.Message)
            Throw New RegistryHelperException(message.ToString())
        End Try
    End Sub

    Public Shared Function ReadRegistryValue(subKey As Microsoft.Win32.RegistryKey, valueName As String, Optional throwOnEmptyValue As Boolean = True) As String
        Dim value As String = String.Empty
        Try
            ' GetValue returns Nothing for an absent value, which counts as empty here. With
            ' throwOnEmptyValue False, the method then returns Nothing instead of throwing.
            value = subKey.GetValue(valueName)
            If String.IsNullOrEmpty(value) And throwOnEmptyValue Then
                Dim message As New Text.StringBuilder()
                message.AppendLine(String.Format("Registry value not found: {0}\{1}\{2}", "HKEY_CURRENT_USER", subKey, valueName))
                Throw New RegistryHelperException(message.ToString())
            End If
        Catch ex As Exception
            Dim message As New Text.StringBuilder()
            message.AppendLine(String.Format("Exception while reading registry value: {0}\{1}\{2}", "HKEY_CURRENT_USER", subKey, valueName))
            message.AppendLine(ex.Message)
            Throw New RegistryHelperException(message.ToString())
        End Try
        Return value
    End Function

End Class
