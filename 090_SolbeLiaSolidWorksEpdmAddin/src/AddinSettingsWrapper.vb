' Combines the serialized add-in settings with values kept in a registry subkey and exposes them
' as properties. The constructor opens the subkey once, and every registry-backed getter and
' setter goes through RegistryHelper on each access, so nothing is cached. Boolean entries are
' written as invariant "True"/"False" text and read back with Boolean.TryParse. ProfilePath works
' out the effective profile location from the override entry, the vault flag and the vault root.
Imports Microsoft.Win32
Imports System.Globalization
Imports System.IO

Public Class AddinSettingsWrapper

    Private _subkey As RegistryKey

    Public Sub New(ByVal settings As AddinSettings, ByVal vaultRootFolderPath As String)
        _settings = settings
        _vaultRootFolderPath = vaultRootFolderPath

        ' A failure to open the subkey is swallowed so construction always succeeds; _subkey then
        ' stays Nothing and is passed as is to every later RegistryHelper call.
        Try
            _subkey = RegistryHelper.GetRegistryKey("Software\Garneria Software\ObveVik 6\Service", True)
        Catch ex As Exception
        End Try
    End Sub

    Private _settings As AddinSettings
    ''' <summary>
    ''' Read live from the wrapped settings, so later changes to that object show here.
    ''' </summary>
    Public ReadOnly Property IsVaultProfile As Boolean
        Get
            Return _settings.IsVaultProfile
        End Get
    End Property
    Private _vaultRootFolderPath As String
    ''' <summary>
    ''' ProfilePath uses this only when the settings mark a vault profile, and a new value changes
    ''' the resolved path on the next read.
    ''' </summary>
    Public Property VaultRootFolderPath As String
        Get
            Return _vaultRootFolderPath
        End Get
        Set(ByVal value As String)
            _vaultRootFolderPath = value
        End Set
    End Property

    Public Property EndRunningProcesses As Boolean
        Get
            Dim ret As Boolean = False
            Dim val As String = RegistryHelper.ReadRegistryValue(_subkey, "EndRunningProcesses", True)
            ' TryParse leaves ret False when val is Nothing or is not "True" or "False" in any
            ' letter case, so an absent entry means off.
            Boolean.TryParse(val, ret)
            Return ret
        End Get
        Set(ByVal value As Boolean)
            RegistryHelper.WriteRegistryValue(_subkey, "EndRunningProcesses", value.ToString(CultureInfo.InvariantCulture))
        End Set
    End Property

    Public Property DisableAddin As Boolean
        Get
            ' Unlike most flags here, a failing read reports the add-in as disabled instead of
            ' letting the exception escape.
            Try
                Dim ret As Boolean = False
                Dim val As String = RegistryHelper.ReadRegistryValue(_subkey, "Disabled", True)
                Boolean.TryParse(val, ret)
                Return ret
            Catch ex As Exception
                Return True
            End Try
        End Get
        Set(ByVal value As Boolean)
            RegistryHelper.WriteRegistryValue(_subkey, "Disabled", value.ToString(CultureInfo.InvariantCulture))
        End Set
    End Property

    Public Property OverrideProfilePath As Boolean
        Get
            Dim ret As Boolean = False
            Dim val As String = RegistryHelper.ReadRegistryValue(_subkey, "OverrideProfilePath", False)
            Boolean.TryParse(val, ret)
            Return ret
        End Get
        Set(ByVal value As Boolean)
            RegistryHelper.WriteRegistryValue(_subkey, "OverrideProfilePath", value.ToString(CultureInfo.InvariantCulture))
        End Set
    End Property

    Public Property OverridenProfilePath As String
        Get
            Return RegistryHelper.ReadRegistryValue(_subkey, "OverridenProfilePath", False)
        End Get
        Set(ByVal value As String)
            RegistryHelper.WriteRegistryValue(_subkey, "OverridenProfilePath", value)
        End Set
    End Property

    Public Property AutoRestart As Boolean
        Get
            Dim ret As Boolean = False
            Dim val As String = RegistryHelper.ReadRegistryValue(_subkey, "AutoRestart", True)
            Boolean.TryParse(val, ret)
            Return ret
        End Get
        Set(ByVal value As Boolean)
            RegistryHelper.WriteRegistryValue(_subkey, "AutoRestart", value.ToString(CultureInfo.InvariantCulture))
        End Set
    End Property

    Public Property ShowDisabledWarning As Boolean
        Get
            ' A failing read is treated as no warning and returns False.
            Try
                Dim ret As Boolean = False
                Dim val As String = RegistryHelper.ReadRegistryValue(_subkey, "ShowDisabledWarning", True)
                Boolean.TryParse(val, ret)
                Return ret
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            RegistryHelper.WriteRegistryValue(_subkey, "ShowDisabledWarning", value.ToString(CultureInfo.InvariantCulture))
        End Set
    End Property

    Public Property LoggingEnabled As Boolean
        Get
            Dim ret As Boolean = False
            Dim val As String = RegistryHelper.ReadRegistryValue(_subkey, "Logging", True)
            Boolean.TryParse(val, ret)
            Return ret
        End Get
        Set(ByVal value As Boolean)
            RegistryHelper.WriteRegistryValue(_subkey, "Logging", value.ToString(CultureInfo.InvariantCulture))
        End Set
    End Property

    Public ReadOnly Property ProfilePath As String
        Get
            ' The override entry wins, then a vault profile joined to the vault root, then the
            ' stored path unchanged. Example: with no override, vault root C:\Vault and stored
            ' path Profiles\p.xml, the result is C:\Vault\Profiles\p.xml on Windows.
            If OverrideProfilePath Then
                Return OverridenProfilePath
            ElseIf _settings.IsVaultProfile Then
                ' One separator is inserted between root and relative path, and neither side is
                ' trimmed.
                Return String.Format("{0}{1}{2}", _vaultRootFolderPath, Path.DirectorySeparatorChar, _settings.ProfilePath)
            Else
                Return _settings.ProfilePath
            End If
        End Get
    End Property

    Public Property ServicePath As String
        Get
            Return RegistryHelper.ReadRegistryValue(_subkey, "ServicePath", True)
        End Get
        Set(ByVal value As String)
            RegistryHelper.WriteRegistryValue(_subkey, "ServicePath", value)
        End Set
    End Property

    ''' <summary>
    ''' Kept as raw text, and nothing here checks that it is numeric.
    ''' </summary>
    Public Property Timeout As String
        Get
            Return RegistryHelper.ReadRegistryValue(_subkey, "ServiceStartTimeout", True)
        End Get
        Set(ByVal value As String)
            RegistryHelper.WriteRegistryValue(_subkey, "ServiceStartTimeout", value)
        End Set
    End Property
End Class
