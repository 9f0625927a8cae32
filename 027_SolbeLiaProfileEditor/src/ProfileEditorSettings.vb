' Gives typed access to application settings kept as string values in named sections of a
' SettingResource (Analytics, Security, General, Backups, UserInterface, HistoryView, Copy and
' ActivityEditor). Nearly every getter looks up Sections(section).Settings(key).Value and converts
' the text to the property type, each with its own fallback for empty or unparseable text. The
' matching setters write the converted value back to the same key. RegistrySettings exposes these
' values through IApplicationSettings, except Theme, which is read straight from the current
' user's registry hive rather than from the sections. Save only calls WriteToRegistry.
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Settings
Imports Microsoft.Win32
Imports System
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Xml.Linq

''' <summary>
''' Adds nothing to SettingResource, so it behaves exactly as its base class.
''' </summary>
Public Class ProfileEditorSettings
    Inherits SettingResource

End Class


''' <summary>
''' Maps IApplicationSettings members, plus editor-only settings, onto string entries of the
''' inherited sections; the section and key strings, not the property name, decide where a value is
''' stored, e.g. UpdateCheckerInterval lives under General/UpdateCheckInterval.
''' </summary>
Public Class RegistrySettings
    Inherits SettingResource
    Implements IApplicationSettings

    ''' <summary>
    ''' Fallback returned by MaxBackupsToKeep when the stored text is empty; it is not an upper
    ''' bound, since any stored number is returned as is.
    ''' </summary>
    Private Const MAX_BACKUPS_TO_KEEP As Integer = 10

    ''' <summary>
    ''' Builds the settings from an existing XML element, passing it unchanged to the
    ''' SettingResource constructor.
    ''' </summary>
    Sub New(source As XElement)
        MyBase.New(source)
    End Sub

    ''' <summary>
    ''' Leaves all setup to SettingResource's parameterless constructor, which VB calls implicitly.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "Analytics Settings"
    Public Property RecordUsageData As Boolean
        Get

            ' Boolean.TryParse writes False into result whenever it fails, so this True never
            ' survives: empty or unrecognised text reads as False, and only "true" in any casing,
            ' optionally padded with spaces, reads as True.
            Dim result As Boolean = True
            Boolean.TryParse(Me.Sections("Analytics").Settings("RecordUsageData").Value, result)

            Return result

        End Get
        Set(value As Boolean)

            ' Stores "True" or "False", which the getter parses back.
            Me.Sections("Analytics").Settings("RecordUsageData").Value = value.ToString()

        End Set
    End Property
#End Region

#Region "Security Information"
    ''' <summary>
    ''' Plain pass-through string; the text is neither validated nor trimmed in either direction.
    ''' </summary>
    Public Property LicenseFileDirectoryName As String Implements IApplicationSettings.LicenseFileDirectoryName
        Get

            Return Me.Sections("Security").Settings("LicenseFileDirectoryName").Value

        End Get
        Set(value As String)

            Me.Sections("Security").Settings("LicenseFileDirectoryName").Value = value

        End Set
    End Property

    Public Property ActivationServerUri As System.Uri Implements IApplicationSettings.ActivationServerUri
        Get

            Dim setting As String = Me.Sections("Security").Settings("ActivationServerUrl").Value

            ' Empty text gives Nothing; any other text must be a valid URI string or the Uri
            ' constructor throws UriFormatException.
            If String.IsNullOrEmpty(setting) Then
                Return Nothing
            Else
                Return New System.Uri(setting)
            End If

        End Get
        Set(value As System.Uri)

            Me.Sections("Security").Settings("ActivationServerUrl").Value = value.AbsoluteUri

        End Set
    End Property

    Public Property LicenseManagerHostId As String Implements IApplicationSettings.LicenseManagerHostId
        Get

            Return Me.Sections("Security").Settings("LicenseManagerHostId").Value

        End Get
        Set(value As String)

            Me.Sections("Security").Settings("LicenseManagerHostId").Value = value

        End Set
    End Property

    Public Property LicenseSource As LicenseSource Implements IApplicationSettings.LicenseSource
        Get

            Dim value As String = Me.Sections("Security").Settings("LicenseSource").Value

            If String.IsNullOrEmpty(value) Then
                ' An empty entry yields the LicenseSource member whose value is 0.
                Return CType(0, LicenseSource)
            Else
                ' Enum.Parse here is case-sensitive and accepts either a member name or its
                ' numeric text, e.g. "1"; an unknown name throws ArgumentException, and the
                ' returned Object is converted to LicenseSource on return.
                Return System.Enum.Parse(GetType(LicenseSource), value)
            End If

        End Get
        Set(value As LicenseSource)

            ' Writes the member name, or the number for an undefined value, and both forms are
            ' accepted by Enum.Parse in the getter.
            Me.Sections("Security").Settings("LicenseSource").Value = value.ToString()

        End Set
    End Property

    Public Property LicenseManagerHostName As String Implements IApplicationSettings.LicenseManagerHostName
        Get

            Return Me.Sections("Security").Settings("LicenseManagerHostName").Value

        End Get
        Set(value As String)

            Me.Sections("Security").Settings("LicenseManagerHostName").Value = value

        End Set
    End Property

    Public Property LicenseManagerPort As Int32 Implements IApplicationSettings.LicenseManagerPort
        Get

            Dim value As String = Me.Sections("Security").Settings("LicenseManagerPort").Value
            ' Empty text keeps 0; non-numeric or out-of-range text such as "99999999999" also
            ' gives 0, because TryParse resets port on failure.
            Dim port As Int32 = 0

            If Not String.IsNullOrEmpty(value) Then
                Int32.TryParse(value, port)
            End If

            Return port

        End Get
        Set(value As Int32)

            Me.Sections("Security").Settings("LicenseManagerPort").Value = value.ToString()

        End Set
    End Property

    Public Property ActivationCode As String Implements IApplicationSettings.ActivationCode
        Get

            Return Me.Sections("Security").Settings("ActivationCode").Value

        End Get
        Set(value As String)

            Me.Sections("Security").Settings("ActivationCode").Value = value

        End Set
    End Property

    Public Property ActivationTimeout As Int32 Implements IApplicationSettings.ActivationTimeout
        Get

            Dim value As String = Me.Sections("Security").Settings("ActivationTimeout").Value
            Dim result As Integer = 0
            ' There is no empty check here, but TryParse fails on empty or Nothing and leaves 0,
            ' so the result matches the port getter.
            Int32.TryParse(value, result)

            Return result

        End Get
        Set(value As Int32)

            ' Invariant culture keeps the stored digits independent of the user's regional
            ' settings.
            Dim temp As String = Convert.ToString(value, CultureInfo.InvariantCulture)
            Me.Sections("Security").Settings("ActivationTimeout").Value = temp

        End Set
    End Property
#End Region

#Region "General"
    Public Property SolidWorksProgIdToUse As String
        Get
            Return Me.Sections("General").Settings("SolidWorksProgIdToUse").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("SolidWorksProgIdToUse").Value = value
        End Set
    End Property

    Public Property Language As String Implements IApplicationSettings.Language
        Get
            Return Me.Sections("General").Settings("Language").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("Language").Value = value
        End Set
    End Property
#End Region

#Region "Backups"
    Public Property EnableProfileBackups As Boolean
        Get

            Dim setting As String = Me.Sections("Backups").Settings("EnableProfileBackups").Value

            ' Empty text means enabled; other text must be "True" or "False" in any case, or
            ' Convert.ToBoolean throws FormatException instead of falling back silently as the
            ' TryParse-based getters do.
            If String.IsNullOrEmpty(setting) Then
                Return True
            Else
                Return Convert.ToBoolean(setting, CultureInfo.InvariantCulture)
            End If

        End Get
        Set(value As Boolean)

            Me.Sections("Backups").Settings("EnableProfileBackups").Value = Convert.ToString(value, CultureInfo.InvariantCulture)

        End Set
    End Property

    Public Property MaxBackupsToKeep As Int32
        Get

            Dim setting As String = Me.Sections("Backups").Settings("MaxBackupsToKeep").Value

            If String.IsNullOrEmpty(setting) Then
                Return MAX_BACKUPS_TO_KEEP
            Else
                ' Convert.ToInt32 throws FormatException for non-numeric text and
                ' OverflowException beyond Int32, e.g. for "3000000000".
                Return Convert.ToInt32(setting, CultureInfo.InvariantCulture)
            End If

        End Get
        Set(value As Int32)

            Me.Sections("Backups").Settings("MaxBackupsToKeep").Value = Convert.ToString(value, CultureInfo.InvariantCulture)

        End Set
    End Property
#End Region

#Region "Updates"
    Public Property CheckForUpdates As Boolean
        Get

            ' Read from the General section, not a separate updates section; empty means True, and
            ' malformed text throws as in EnableProfileBackups.
            Dim setting As String = Me.Sections("General").Settings("CheckForUpdates").Value

            If String.IsNullOrEmpty(setting) Then
                Return True
            Else
                Return Convert.ToBoolean(setting, CultureInfo.InvariantCulture)
            End If

        End Get
        Set(value As Boolean)

            Me.Sections("General").Settings("CheckForUpdates").Value = Convert.ToString(value, CultureInfo.InvariantCulture)

        End Set
    End Property

    Public Property UpdateCheckerInterval As Double
        Get

            Dim value As String = Me.Sections("General").Settings("UpdateCheckInterval").Value
            ' Empty text gives 1, but unparseable text gives 0, since TryParse overwrites result
            ' on failure.
            Dim result As Double = 1

            If Not String.IsNullOrEmpty(value) Then
                Double.TryParse(value, result)
            End If

            Return result

        End Get
        Set(value As Double)

            ' Both this ToString and the getter's TryParse use the current culture, so 1.5 written
            ' as "1.5" may not read back the same under a culture with a comma decimal separator.
            Me.Sections("General").Settings("UpdateCheckInterval").Value = value.ToString()

        End Set
    End Property

    Public Property UpdateCheckerSkipVersion As System.Version
        Get

            Dim value As String = Me.Sections("General").Settings("UpdateCheckerSkipVersion").Value

            If String.IsNullOrEmpty(value) Then
                Return Nothing
            Else
                ' System.Version needs two to four dot-separated numeric parts, e.g. "2.1.0";
                ' anything else throws.
                Return New System.Version(value)
            End If

        End Get
        Set(value As System.Version)

            ' Version.ToString writes only the components that were set, so "2.1" stays "2.1";
            ' value must not be Nothing.
            Me.Sections("General").Settings("UpdateCheckerSkipVersion").Value = value.ToString()

        End Set
    End Property
#End Region

#Region "User Interface"
    ''' <summary>
    ''' All window-geometry properties share this pattern: empty or unparseable text gives 0, and
    ''' values are written with current-culture ToString, so decimals survive only if reading and
    ''' writing happen under the same culture.
    ''' </summary>
    Public Property MainUserInterfaceWidth As Double Implements IApplicationSettings.MainUserInterfaceWidth
        Get
            Dim value As String = Me.Sections("UserInterface").Settings("Width").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Settings("Width").Value = value.ToString()
        End Set
    End Property

    Public Property MainUserInterfaceHeight As Double Implements IApplicationSettings.MainUserInterfaceHeight
        Get
            Dim value As String = Me.Sections("UserInterface").Settings("Height").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Settings("Height").Value = value.ToString()
        End Set
    End Property

    Public Property MainUserInterfaceTop As Double Implements IApplicationSettings.MainUserInterfaceTop
        Get
            Dim value As String = Me.Sections("UserInterface").Settings("Top").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Settings("Top").Value = value.ToString()
        End Set
    End Property

    Public Property MainUserInterfaceLeft As Double Implements IApplicationSettings.MainUserInterfaceLeft
        Get
            Dim value As String = Me.Sections("UserInterface").Settings("Left").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Settings("Left").Value = value.ToString()
        End Set
    End Property

    Public Property ProfileExplorerWidth As Double
        Get
            Dim value As String = Me.Sections("UserInterface").Settings("ProfileExplorerWidth").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Settings("ProfileExplorerWidth").Value = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' HistoryView uses the same Width, Height, Top and Left key names as the main window, but in
    ''' its own section, so the two windows never overwrite each other.
    ''' </summary>
    Public Property HistoryViewWidth As Double
        Get
            Dim value As String = Me.Sections("HistoryView").Settings("Width").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("HistoryView").Settings("Width").Value = value.ToString()
        End Set
    End Property

    Public Property HistoryViewHeight As Double
        Get
            Dim value As String = Me.Sections("HistoryView").Settings("Height").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("HistoryView").Settings("Height").Value = value.ToString()
        End Set
    End Property

    Public Property HistoryViewTop As Double
        Get
            Dim value As String = Me.Sections("HistoryView").Settings("Top").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("HistoryView").Settings("Top").Value = value.ToString()
        End Set
    End Property

    Public Property HistoryViewLeft As Double
        Get
            Dim value As String = Me.Sections("HistoryView").Settings("Left").Value
            Dim result As Double = 0
            If Not String.IsNullOrEmpty(value) Then Double.TryParse(value, result)
            Return result
        End Get
        Set(value As Double)
            Me.Sections("HistoryView").Settings("Left").Value = value.ToString()
        End Set
    End Property

    Public Property Theme As String Implements IApplicationSettings.Theme
        Get
            Dim themeValue As String
            ' Path under HKEY_CURRENT_USER; the value is read live on every get and never comes
            ' from or goes to Sections.
            Dim regKeyName As String = "Software\GarneRia Software\ObveVik 6\UserInterface"

            ' 1
            ' Open the registry key.
            Using resourceKey As RegistryKey = Registry.CurrentUser.OpenSubKey(regKeyName)

                ' 2
                ' Test for the existence of the key.
                If resourceKey Is Nothing Then
                    ' Returning inside Using still disposes the key; a missing key yields Nothing
                    ' rather than the "Classic" default.
                    Return Nothing
                End If

                ' 3
                ' Obtain the value for the given registry key.
                themeValue = CStr(resourceKey.GetValue("Theme"))

                ' 4
                ' Check for an empty setting and set it to the default
                If String.IsNullOrEmpty(themeValue) Then
                    ' GetValue returns Nothing for an absent value and CStr keeps it Nothing, so
                    ' both a missing and an empty value fall back to "Classic".
                    themeValue = "Classic"
                Else
                    ' Map the legacy theme name
                    ' Otherwise assume this is a custom theme
                    If themeValue = "Legacy" Then
                        ' For example, "Legacy" becomes "Classic", while a name like "Dark" is
                        ' returned as is.
                        themeValue = "Classic"
                    End If
                End If

            End Using

            Return themeValue

        End Get
        Set(value As String)
            Throw New NotImplementedException
        End Set
    End Property

    Public Property ShowProfileOptions As Boolean Implements IApplicationSettings.ShowProfileOptions
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property
#End Region

#Region "Copy Enhancer"
    ''' <summary>
    ''' Stored as raw text under the Copy/ActiveCopyProfile key.
    ''' </summary>
    Public Property ActiveCopyPropfile As String
        Get
            Return Me.Sections("Copy").Settings("ActiveCopyProfile").Value
        End Get
        Set(value As String)
            Me.Sections("Copy").Settings("ActiveCopyProfile").Value = value
        End Set
    End Property
#End Region

#Region "Activity Editor"
    Public Property ActivityEditorPropertiesGridHeight As GridLength
        Get
            Dim propertiesGridHeight As Double
            ' A failed parse, including for empty text, falls back to a 150-pixel GridLength;
            ' parsed values always become pixel-unit lengths.
            If Double.TryParse(Me.Sections("ActivityEditor").Settings("PropertiesGridHeight").Value, propertiesGridHeight) Then
                Return New GridLength(propertiesGridHeight)
            Else
                Return New GridLength(150)
            End If
        End Get
        Set(value As GridLength)
            ' GridLength.ToString writes "Auto" or a star form such as "2*" for non-pixel lengths;
            ' those fail to parse on reading and come back as the 150 default, so only pixel
            ' lengths round-trip.
            Me.Sections("ActivityEditor").Settings("PropertiesGridHeight").Value = value.ToString()
        End Set
    End Property

    Public Property ActivityEditorToolboxGridWidth As GridLength
        Get
            Dim toolboxGridWidth As Double
            ' Same scheme as the properties grid height, with a 250-pixel fallback.
            If Double.TryParse(Me.Sections("ActivityEditor").Settings("ToolboxGridWidth").Value, toolboxGridWidth) Then
                Return New GridLength(toolboxGridWidth)
            Else
                Return New GridLength(250)
            End If
        End Get
        Set(value As GridLength)
            Me.Sections("ActivityEditor").Settings("ToolboxGridWidth").Value = value.ToString()
        End Set
    End Property

#End Region

    Public Property ShowDebugMenu As Boolean
        Get

            Dim result As Boolean = False
            Dim setting As String = Me.Sections("General").Settings("ShowDebugMenu").Value

            ' Defaults to hidden: empty text skips parsing, and unrecognised text makes TryParse
            ' write False.
            If Not String.IsNullOrEmpty(setting) Then
                Boolean.TryParse(setting, result)
            End If

            Return result

        End Get
        Set(value As Boolean)

            Me.Sections("General").Settings("ShowDebugMenu").Value = value.ToString(CultureInfo.InvariantCulture)

        End Set
    End Property

    ''' <summary>
    ''' The application name is not used; every name reads and writes the single
    ''' Security/LicenseSource entry through LicenseSource.
    ''' </summary>
    Public Property LicenseSourceFor(licensedApplicationName As String) As LicenseSource Implements IApplicationSettings.LicenseSourceFor
        Get
            Return Me.LicenseSource
        End Get
        Set(value As LicenseSource)
            Me.LicenseSource = value
        End Set
    End Property

    ''' <summary>
    ''' Likewise, every application name shares the one Security/ActivationCode entry through
    ''' ActivationCode.
    ''' </summary>
    Public Property ActivationCodeFor(licensedApplicationName As String) As String Implements IApplicationSettings.ActivationCodeFor
        Get
            Return Me.ActivationCode
        End Get
        Set(value As String)
            Me.ActivationCode = value
        End Set
    End Property

    ''' <summary>
    ''' Persisting is left entirely to WriteToRegistry; Save adds no step of its own.
    ''' </summary>
    Public Sub Save() Implements IApplicationSettings.Save

        Me.WriteToRegistry()

    End Sub

End Class
