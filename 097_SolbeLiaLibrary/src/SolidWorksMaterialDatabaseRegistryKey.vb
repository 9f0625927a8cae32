' Reads a semicolon-separated list of material database folders from a per-user registry value,
' then collects the files matching the base class filter from those folders that exist.
Imports System.IO
Imports Microsoft.Win32

Public Class SolidWorksMaterialDatabaseRegistryKey
    Inherits SolidWorksMaterialDatabaseSource

    Private ReadOnly _valueName As String = "Material Database Folders"

    Public ReadOnly Property VersionKeyName As String
        Get
            ' Example: Name "App" and Version 5 give "App 5".
            Return $"{Name} {Version}"
        End Get
    End Property

    Public Property Name As String

    Public Property Version As Integer

    Public Property RelativeRegistryKey As String

    ''' <summary>
    ''' Folders that no longer exist are skipped silently, so GetFiles is never called on a missing
    ''' path.
    ''' </summary>
    Public Overrides Function GetMaterialDatabaseFiles() As FileInfo()
        Dim pathAry = Me.GetMaterialDatasePaths
        Dim result As New List(Of FileInfo)
        For Each path In pathAry
            If Directory.Exists(path) Then
                Dim di As New DirectoryInfo(path)
                result.AddRange(di.GetFiles(SolidWorksMaterialDatabaseSource.FileFilter))
            End If
        Next
        Return result.ToArray
    End Function

    Public Function GetMaterialDatasePaths() As String()
        Dim result As New List(Of String)
        Dim registryKey As RegistryKey = Nothing
        Try
            ' RelativeRegistryKey is resolved under HKEY_CURRENT_USER and opened read-only; a
            ' missing key gives Nothing and then an empty result.
            registryKey = Registry.CurrentUser.OpenSubKey(RelativeRegistryKey)
            If registryKey Is Nothing Then
                Exit Try
            End If

            Dim value = registryKey.GetValue(Me._valueName)
            If value IsNot Nothing Then
                ' Split keeps empty entries, so a trailing semicolon adds an empty path, which
                ' Directory.Exists later rejects.
                result.AddRange(CStr(value).Split(";"c))
            End If

        Finally
            If registryKey IsNot Nothing Then
                registryKey.Close()
            End If
        End Try

        Return result.ToArray
    End Function

End Class
