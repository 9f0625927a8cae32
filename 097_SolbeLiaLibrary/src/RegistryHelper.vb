Imports Microsoft.Win32

Public NotInheritable Class RegistryHelper

    ''' <summary>
    ''' Opens a subkey of root; with write access it is created when missing. Without write access
    ''' a missing subkey gives Nothing.
    ''' </summary>
    Public Shared Function GetRegistryKey(subkeyName As String, root As RegistryKey, writable As Boolean) As RegistryKey
        If writable Then
            Return root.CreateSubKey(subkeyName)
        End If
        Return root.OpenSubKey(subkeyName, False)
    End Function

    ''' <summary>
    ''' A missing key or value reads as Nothing, or throws when throwOnEmptyValue is True.
    ''' </summary>
    Public Shared Function ReadRegistryValue(key As RegistryKey, valueName As String, throwOnEmptyValue As Boolean) As String
        Dim value = If(key Is Nothing, Nothing, TryCast(key.GetValue(valueName), String))
        If String.IsNullOrEmpty(value) AndAlso throwOnEmptyValue Then
            Throw New InvalidOperationException(String.Format("Registry value '{0}' not found.", valueName))
        End If
        Return value
    End Function

    Public Shared Sub WriteRegistryValue(key As RegistryKey, valueName As String, value As String)
        key.SetValue(valueName, value)
    End Sub
End Class
