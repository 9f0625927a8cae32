' Wraps the section-and-setting tree inherited from SettingResource in typed properties for
' licensing and activation, logging, list synchronization, window geometry, command-line sessions
' and many user-interface switches. Each property finds its text by a section name, sometimes a
' subsection, and a setting name. It then converts the text: Booleans and Integers take a fixed
' default when the text is empty, Doubles fall back to 0, and enums go through Enum.Parse or
' Enum.TryParse. Setters write the converted text back to the same path, and Save is the class's
' one call into the base WriteToRegistry. EnableObveVikAddIn is the only property that skips the
' tree and reads and writes a per-user registry key itself.
Option Strict On


Imports SolbeLia.Library.Settings
Imports SolbeLia.Interfaces.Application
Imports System.Xml.Linq
Imports System.Globalization
Imports Microsoft.Win32
Imports System.IO

Namespace Global.SolbeLia.ObveVik

''' <summary>
''' Declares no fields of its own, so every value read or written goes through the inherited
''' Sections tree, the registry key used by EnableObveVikAddIn, or the file check in
''' ListEditorExecutable. Only the properties with an Implements clause belong to
''' IApplicationSettings. The rest, such as RecordUsageData and the task window and profile wizard
''' geometry, can be reached only through a RegistrySettings reference.
''' </summary>
Public Class RegistrySettings : Inherits SettingResource : Implements IApplicationSettings

    ''' <summary>
    ''' Both constructors only forward to SettingResource. The XElement overload passes its source
    ''' straight to the base constructor, and this class does no parsing of it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(source As XElement)
        MyBase.New(source)
    End Sub

    ''' <summary>
    ''' Defaults to True only when the stored text is empty. Boolean.TryParse sets result to False
    ''' when it fails, so unreadable text such as "yes" reads as False, not as the True default.
    ''' "TRUE" and " false " do parse, because the match ignores case and surrounding white space.
    ''' </summary>
    Public Property RecordUsageData As Boolean
        Get
            Dim result As Boolean = True

            Dim v As String = Me.Sections("UsageRecorder").Settings("RecordUsageData").Value

            If Not String.IsNullOrEmpty(v) Then
                Boolean.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Boolean)
            ' Boolean.ToString writes "True" or "False", which TryParse in the getter reads back.
            Me.Sections("UsageRecorder").Settings("RecordUsageData").Value = value.ToString()
        End Set
    End Property


#Region "Security Settings"

    ''' <summary>
    ''' Plain pass-through: whatever text is stored, empty included, comes back unchanged, and
    ''' nothing checks that it names an existing directory.
    ''' </summary>
    Public Property LicenseFileDirectoryName As String Implements IApplicationSettings.LicenseFileDirectoryName
        Get
            Dim directoryName As String = Me.Sections("Security").Settings("LicenseFileDirectoryName").Value

            Return directoryName
        End Get
        Set(value As String)
            Me.Sections("Security").Settings("LicenseFileDirectoryName").Value = value
        End Set
    End Property

    Public Property ActivationServerUri As Uri Implements IApplicationSettings.ActivationServerUri
        Get
            ' The stored setting is named ActivationServerUrl, not ActivationServerUri, and the
            ' getter and setter must keep using that same key.
            Dim v As String = Me.Sections("Security").Settings("ActivationServerUrl").Value

            ' Empty text means no server and yields Nothing. Any other text goes to New Uri, which
            ' throws UriFormatException for text that is not an absolute URI, for example
            ' "activation/server" with no scheme.
            Return If(String.IsNullOrEmpty(v), Nothing, New Uri(v))
        End Get
        Set(value As Uri)
            ' Stored as AbsoluteUri, the full escaped form, which New Uri in the getter reads
            ' back; Nothing (no address yet) as empty text, which the getter reads as Nothing.
            Me.Sections("Security").Settings("ActivationServerUrl").Value = If(value Is Nothing, String.Empty, value.AbsoluteUri)
        End Set
    End Property

    Public Property LicenseManagerHostId As String Implements IApplicationSettings.LicenseManagerHostId
        Get
            Dim hostId As String = Me.Sections("Security").Settings("LicenseManagerHostId").Value

            Return hostId
        End Get
        Set(value As String)
            Me.Sections("Security").Settings("LicenseManagerHostId").Value = value
        End Set
    End Property

    Public Property LicenseSource As LicenseSource Implements IApplicationSettings.LicenseSource
        Get
            Dim licenseSourceText As String = Me.Sections("Security").Settings("LicenseSource").Value

            ' Empty text defaults to DigitalRightsManagement. Otherwise Enum.Parse is
            ' case-sensitive here and throws ArgumentException for an unknown name. It also
            ' accepts a numeric string such as "7" even when no member has that value, and returns
            ' that number cast to LicenseSource.
            Return If(String.IsNullOrEmpty(licenseSourceText), LicenseSource.DigitalRightsManagement, CType([Enum].Parse(GetType(LicenseSource), licenseSourceText), LicenseSource))
        End Get
        Set(value As LicenseSource)
            ' Writes the member name, for example "DigitalRightsManagement", which is the form
            ' Enum.Parse in the getter expects.
            Me.Sections("Security").Settings("LicenseSource").Value = value.ToString
        End Set
    End Property
    ''' <summary>
    ''' "obvevik" in any letter case maps to the top-level Security LicenseSource, so this
    ''' property and LicenseSource share one value. Every other name gets its own subsection
    ''' under Security.
    ''' </summary>
    Public Property LicenseSourceFor(licensedApplicationName As String) As LicenseSource Implements IApplicationSettings.LicenseSourceFor
        Get
            ' The argument is lower-cased before the test, so "ObveVik" and "OBVEVIK" both take
            ' this path. A Nothing name fails at ToLower before any lookup is made.
            If licensedApplicationName.ToLower = "obvevik" Then
                Return Me.LicenseSource
            End If

            ' Other names address Security, then a subsection named exactly as passed, not the
            ' lower-cased form used in the test above.
            Dim licenseSourceText As String = Me.Sections("Security").Sections(licensedApplicationName).Settings("LicenseSource").Value

            ' Uses the same parsing and the same DigitalRightsManagement default as LicenseSource,
            ' but on the subsection's own setting. An application with nothing stored therefore
            ' gets that default, not the top-level LicenseSource value.
            Return If(String.IsNullOrEmpty(licenseSourceText), LicenseSource.DigitalRightsManagement, CType([Enum].Parse(GetType(LicenseSource), licenseSourceText), LicenseSource))
        End Get
        Set(value As LicenseSource)
            ' Must use the same comparison as the getter, or a value written for "ObveVik"
            ' would be read back from a different setting.
            If licensedApplicationName.ToLower = "obvevik" Then
                Me.LicenseSource = value
            Else
                ' Stores the member name in the named application's subsection and leaves the
                ' top-level LicenseSource untouched.
                Me.Sections("Security").Sections(licensedApplicationName).Settings("LicenseSource").Value = value.ToString()
            End If
        End Set
    End Property


    Public Property LicenseManagerHostName As String Implements IApplicationSettings.LicenseManagerHostName
        Get
            Dim hostName As String = Me.Sections("Security").Settings("LicenseManagerHostName").Value

            Return hostName
        End Get
        Set(value As String)
            Me.Sections("Security").Settings("LicenseManagerHostName").Value = value
        End Set
    End Property

    Public Property LicenseManagerPort As Integer Implements IApplicationSettings.LicenseManagerPort
        Get
            Dim v As String = Me.Sections("Security").Settings("LicenseManagerPort").Value
            ' 5053 is used only when the text is empty. Integer.TryParse sets port to 0 when it
            ' fails, so "abc" or "99999999999" (too large for Integer) returns 0. Parsed values
            ' get no range check, so "70000" comes back as 70000.
            Dim port As Integer = 5053
            If Not String.IsNullOrEmpty(v) Then
                Integer.TryParse(v, port)
            End If

            Return port
        End Get
        Set(value As Integer)
            Me.Sections("Security").Settings("LicenseManagerPort").Value = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through of the top-level Security ActivationCode. ActivationCodeFor also lands
    ''' here for the "obvevik" name.
    ''' </summary>
    Public Property ActivationCode As String Implements IApplicationSettings.ActivationCode
        Get
            Dim code As String = Me.Sections("Security").Settings("ActivationCode").Value

            Return code
        End Get
        Set(value As String)
            Me.Sections("Security").Settings("ActivationCode").Value = value
        End Set
    End Property


    ''' <summary>
    ''' Same routing as LicenseSourceFor: "obvevik" in any case reads and writes
    ''' ActivationCode. Other names use Security, then the name's subsection, then
    ''' ActivationCode.
    ''' </summary>
    Public Property ActivationCodeFor(licensedApplicationName As String) As String Implements IApplicationSettings.ActivationCodeFor
        Get
            If licensedApplicationName.ToLower = "obvevik" Then
                Return Me.ActivationCode
            End If

            ' An application with no value in its own subsection gets whatever the base lookup
            ' returns for that setting. It does not fall back to the top-level ActivationCode.
            Return Me.Sections("Security").Sections(licensedApplicationName).Settings("ActivationCode").Value
        End Get
        Set(value As String)
            If licensedApplicationName.ToLower = "obvevik" Then
                Me.ActivationCode = value
            Else
                ' ToString on a String returns the string itself, so this stores value as given.
                Me.Sections("Security").Sections(licensedApplicationName).Settings("ActivationCode").Value = value.ToString()
            End If
        End Set
    End Property

    Public Property ActivationTimeout As Integer Implements IApplicationSettings.ActivationTimeout

        Get
            Dim v As String = Me.Sections("Security").Settings("ActivationTimeout").Value

            Dim timeout As Integer = 0

            ' No empty check comes before parsing. TryParse fails on empty or Nothing text and
            ' leaves timeout at 0, as it also does for non-numeric text, so 0 is the result in
            ' every failure case.
            Integer.TryParse(v, timeout)

            Return timeout
        End Get
        Set(value As Integer)
            ' Written with the invariant culture, so the text is plain digits, with a leading "-"
            ' for negatives, whatever the user's regional settings.
            Dim v As String = Convert.ToString(value, CultureInfo.InvariantCulture)
            Me.Sections("Security").Settings("ActivationTimeout").Value = v
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returned and stored as plain text. No check is made that it names a known language.
    ''' </summary>
    Public Property Language As String Implements IApplicationSettings.Language
        Get
            Return Me.Sections("General").Settings("Language").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("Language").Value = value
        End Set
    End Property

    Public Property ReloadProfileAutomatically As Boolean
        Get
            Dim result As Boolean = False
            ' Empty, Nothing and unreadable text all make TryParse fail, which leaves result
            ' False. False is therefore the value in every case except stored "True" in any letter
            ' case.
            Boolean.TryParse(Me.Sections("General").Settings("ReloadProfileAutomatically").Value, result)
            Return result
        End Get
        Set(value As Boolean)
            ' Boolean.ToString ignores the format provider, so the text is always "True" or
            ' "False".
            Me.Sections("General").Settings("ReloadProfileAutomatically").Value = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property DisableHomeModeEventHandling As Boolean
        Get
            Dim result As Boolean = False
            ' Same rule as ReloadProfileAutomatically: any text TryParse cannot read gives False.
            Boolean.TryParse(Me.Sections("General").Settings("DisableHomeModeEventHandling").Value, result)
            Return result
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("DisableHomeModeEventHandling").Value = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ActiveProfile As String
        Get
            Return Me.Sections("General").Settings("ActiveProfile").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("ActiveProfile").Value = value
        End Set
    End Property

    ''' <summary>
    ''' DefaultProfile has no setter in this class, so its value can come only from what is already
    ''' in the stored settings.
    ''' </summary>
    Public ReadOnly Property DefaultProfile As String
        Get
            Return Me.Sections("General").Settings("DefaultProfile").Value
        End Get
    End Property
    ''' <summary>
    ''' This property and the recent and favourite directory, profile and export-script properties
    ''' below store and return one string each. No splitting or joining into items is done here.
    ''' </summary>
    Public Property RecentTargetDirectories As String
        Get
            Return Me.Sections("General").Settings("RecentTargetDirectories").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("RecentTargetDirectories").Value = value
        End Set
    End Property
    Public Property FavouriteTargetDirectories As String
        Get
            Return Me.Sections("General").Settings("FavouriteTargetDirectories").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("FavouriteTargetDirectories").Value = value
        End Set
    End Property

    Public Property RecentlyActivatedProfiles As String
        Get
            Return Me.Sections("General").Settings("RecentlyActivatedProfiles").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("RecentlyActivatedProfiles").Value = value
        End Set
    End Property
    Public Property FavouriteProfiles As String
        Get
            Return Me.Sections("General").Settings("FavouriteProfiles").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("FavouriteProfiles").Value = value
        End Set
    End Property

    Public Property RecentlyUsedExportScripts As String
        Get
            Return Me.Sections("General").Settings("RecentlyUsedExportScripts").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("RecentlyUsedExportScripts").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through with no check that the directory exists.
    ''' </summary>
    Public Property CustomActivityDirectoryName As String
        Get
            Return Me.Sections("General").Settings("CustomActivityDirectoryName").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("CustomActivityDirectoryName").Value = value
        End Set
    End Property

    Public Property EnableTrace As Boolean
        Get
            Dim traceValueText As String = Me.Sections("General").Settings("Trace").Value

            ' Reads the setting named Trace. Empty text gives False. Otherwise Convert.ToBoolean
            ' calls Boolean.Parse, which accepts "True" or "False" in any case and throws
            ' FormatException for anything else. The TryParse-based getters above fall back
            ' without an error instead.
            Dim enable As Boolean = If(String.IsNullOrEmpty(traceValueText), False, Convert.ToBoolean(traceValueText, CultureInfo.InvariantCulture))

            Return enable
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("Trace").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property EnableBatchModeRestart As Boolean
        Get
            Dim enableRestartText As String = Me.Sections("BatchMode").Settings("EnableRestart").Value

            ' Defaults to True when the text is empty. It uses the same throwing conversion as
            ' EnableTrace, so text such as "1" raises FormatException.
            Dim enableRestart As Boolean = If(String.IsNullOrEmpty(enableRestartText), True, Convert.ToBoolean(enableRestartText, CultureInfo.InvariantCulture))

            Return enableRestart
        End Get
        Set(value As Boolean)
            Me.Sections("BatchMode").Settings("EnableRestart").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property EnableObveVikAddIn() As Boolean
        Get
            ' The getter and the setter each declare this same constant, and the two must stay
            ' identical or they address different keys.
            Const addInGuid As String = "{AF2B721A-8CFC-4C3E-B861-6ED0A083CDF6}"


            ' OpenSubKey returns Nothing when the key does not exist, and the code then reaches
            ' Return False. The Using block disposes the key on every path, including the early
            ' Return.
            Using regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(String.Format("Software\SolidWorks\AddInsStartup\{0}", addInGuid))
                If regkey IsNot Nothing Then
                    ' Reads the key's default (unnamed) value. A missing default value comes back
                    ' as Nothing, and CInt(Nothing) is 0, giving False. Only a value that converts
                    ' to 1 yields True, so a stored 2 also reads as False.
                    Return CInt(regkey.GetValue(String.Empty)) = 1
                End If
            End Using

            Return False
        End Get
        Set(value As Boolean)
            Const addInGuid As String = "{AF2B721A-8CFC-4C3E-B861-6ED0A083CDF6}"

            ' The key is opened writable (second argument True). If the key is absent, nothing is
            ' created and the setting is not stored, so a later get still returns False.
            Using regkey As RegistryKey = Registry.CurrentUser.OpenSubKey(String.Format("Software\SolidWorks\AddInsStartup\{0}", addInGuid), True)
                If regkey IsNot Nothing Then
                    ' Writes 1 or 0 as a DWORD to the default value, which is the form the getter
                    ' compares against 1.
                    regkey.SetValue(String.Empty, If(value, 1, 0), RegistryValueKind.DWord)
                End If
            End Using
        End Set
    End Property

    Public Property PinPropertiesUserInterface As Boolean
        Get
            Dim pinPropertiesUserInterfaceText As String = Me.Sections("PropertiesMode").Settings("PinPropertiesUserInterface").Value

            ' In the PropertiesMode section. Empty text gives False, and text other than True or
            ' False throws FormatException.
            Dim pin As Boolean = If(String.IsNullOrEmpty(pinPropertiesUserInterfaceText), False, Convert.ToBoolean(pinPropertiesUserInterfaceText, CultureInfo.InvariantCulture))

            Return pin
        End Get
        Set(value As Boolean)
            Me.Sections("PropertiesMode").Settings("PinPropertiesUserInterface").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property
#Region "Logging Settings"
    ''' <summary>
    ''' Plain pass-through. No check is made that the directory exists.
    ''' </summary>
    Public Property LogDirectoryName As String
        Get
            Return Me.Sections("Logging").Settings("LogDirectoryName").Value
        End Get
        Set(value As String)
            Me.Sections("Logging").Settings("LogDirectoryName").Value = value
        End Set
    End Property

    Public Property EnableLogging As Boolean
        Get
            Dim enableLoggingText As String = Me.Sections("Logging").Settings("EnableLogging").Value

            ' Empty text gives False, so logging stays off until "True" is stored. Text other than
            ' True or False throws FormatException.
            Dim enable As Boolean = If(String.IsNullOrEmpty(enableLoggingText), False, Convert.ToBoolean(enableLoggingText, CultureInfo.InvariantCulture))

            Return enable
        End Get
        Set(value As Boolean)
            Me.Sections("Logging").Settings("EnableLogging").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property LogEventTypeFilter As SourceLevels
        Get
            Dim sourceLevelsText As String = Me.Sections("Logging").Settings("SourceLevel").Value

            If String.IsNullOrEmpty(sourceLevelsText) Then
                ' Empty text defaults to SourceLevels.Information.
                Return SourceLevels.Information
            Else
                Dim v = SourceLevels.Information

                ' Enum.TryParse here is case-sensitive and accepts names, comma-separated
                ' combinations and numeric strings. When it fails it overwrites v with 0,
                ' SourceLevels.Off, so unreadable text returns Off rather than the Information
                ' default.
                [Enum].TryParse(Of SourceLevels)(sourceLevelsText, v)

                Return v
            End If
        End Get
        Set(value As SourceLevels)
            ' ToString gives a member name, or comma-separated names for a combination without a
            ' name of its own. TryParse in the getter reads both forms back.
            Me.Sections("Logging").Settings("SourceLevel").Value = value.ToString
        End Set
    End Property
#End Region


#Region "Lists Settings"

    Public Property SynchronizeListsAs32BitApplication As Boolean
        Get
            Dim synchronizeAs32BitText As String = Me.Sections("Lists").Settings("SynchronizeListsAs32BitApplication").Value

            ' Empty text gives False, and text other than True or False throws FormatException.
            Dim synchronizeAs32BitApplication As Boolean = If(String.IsNullOrEmpty(synchronizeAs32BitText), False, Convert.ToBoolean(synchronizeAs32BitText, CultureInfo.InvariantCulture))

            Return synchronizeAs32BitApplication
        End Get
        Set(value As Boolean)
            Me.Sections("Lists").Settings("SynchronizeListsAs32BitApplication").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ShowListSynchronizerApplicationWindow As Boolean
        Get
            Dim showApplicationWindowText As String = Me.Sections("Lists").Settings("ShowListSynchronizerApplicationWindow").Value

            ' Same rule as the setting above: False when the text is empty, FormatException for
            ' unreadable text.
            Dim show As Boolean = If(String.IsNullOrEmpty(showApplicationWindowText), False, Convert.ToBoolean(showApplicationWindowText, CultureInfo.InvariantCulture))

            Return show
        End Get
        Set(value As Boolean)
            Me.Sections("Lists").Settings("ShowListSynchronizerApplicationWindow").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ListSynchronizerTimeout As Integer
        Get
            Dim timeoutText As String = Me.Sections("Lists").Settings("ListSynchronizerTimeout").Value

            ' 60000 is used only when the text is empty. Convert.ToInt32 throws FormatException
            ' for non-numeric text and OverflowException for values outside the Integer range,
            ' with no fallback.
            Dim timeout As Integer = If(String.IsNullOrEmpty(timeoutText), 60000, Convert.ToInt32(timeoutText, CultureInfo.InvariantCulture))

            Return timeout
        End Get
        Set(value As Integer)
            Me.Sections("Lists").Settings("ListSynchronizerTimeout").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

#End Region

#Region "Data Table Editor Settings"

    Public Property TextFileEditor As String
        Get
            ' Each data-table editor path sits one level deeper, under DataTableEditors, then the
            ' editor's subsection, then PathToExecutable. TextFileEditor and XmlFileEditor differ
            ' only in that subsection name.
            Return Me.Sections("DataTableEditors").Sections("TextFileEditor").Settings("PathToExecutable").Value
        End Get
        Set(value As String)
            Me.Sections("DataTableEditors").Sections("TextFileEditor").Settings("PathToExecutable").Value = value
        End Set
    End Property

    Public Property XmlFileEditor As String
        Get
            Return Me.Sections("DataTableEditors").Sections("XmlFileEditor").Settings("PathToExecutable").Value
        End Get
        Set(value As String)
            Me.Sections("DataTableEditors").Sections("XmlFileEditor").Settings("PathToExecutable").Value = value
        End Set
    End Property

#End Region

    Public Property UseOnlineHelp As Boolean
        Get
            Dim useOnlineHelpText As String = Me.Sections("General").Settings("UseOnlineHelp").Value

            ' Defaults to True when the text is empty. Text other than True or False throws
            ' FormatException.
            Dim useOnline As Boolean = If(String.IsNullOrEmpty(useOnlineHelpText), True, Convert.ToBoolean(useOnlineHelpText, CultureInfo.InvariantCulture))

            Return useOnline
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("UseOnlineHelp").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ShowProfileNameInTitleBar As Boolean
        Get
            Dim showProfileNameText As String = Me.Sections("General").Settings("ShowProfileNameInTitleBar").Value

            ' Defaults to False when the text is empty. Text other than True or False throws
            ' FormatException.
            Dim show As Boolean = If(String.IsNullOrEmpty(showProfileNameText), False, Convert.ToBoolean(showProfileNameText, CultureInfo.InvariantCulture))

            Return show
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("ShowProfileNameInTitleBar").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property CurrentSessionExitCode As Integer
        Get
            Dim exitCodeText As String = Me.Sections("CommandLine").Settings("CurrentSessionExitCode").Value

            ' There is no default. Empty text throws a plain Exception, so the code must be set
            ' before it is read. Non-numeric text throws from Convert.ToInt32 instead.
            If String.IsNullOrEmpty(exitCodeText) Then
                Throw New Exception("Exit code is not set.")
            Else
                Return Convert.ToInt32(exitCodeText, CultureInfo.InvariantCulture)
            End If
        End Get
        Set(value As Integer)
            ' Written with the invariant culture, which Convert.ToInt32 in the getter also uses.
            Me.Sections("CommandLine").Settings("CurrentSessionExitCode").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property CurrentSession As String
        Get
            Return Me.Sections("CommandLine").Settings("CurrentSession").Value
        End Get
        Set(value As String)
            Me.Sections("CommandLine").Settings("CurrentSession").Value = value
        End Set
    End Property

    Public Property CurrentSessionPath As String
        Get
            Return Me.Sections("CommandLine").Settings("CurrentSessionPath").Value
        End Get
        Set(value As String)
            Me.Sections("CommandLine").Settings("CurrentSessionPath").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Writes under CommandLine, then Sessions, then a subsection named after the session, then
    ''' Path. This per-session store is separate from CurrentSession and CurrentSessionPath: calling
    ''' this does not change CurrentSessionPath, and the class has no getter for it.
    ''' </summary>
    Public Sub SetSessionPath(session As String, value As String)
        Me.Sections("CommandLine").Sections("Sessions").Sections(session).Settings("Path").Value = value
    End Sub

    Public Sub SetSessionExitCode(session As String, value As Integer)
        ' Uses the same per-session layout with an ExitCode setting, written with the invariant
        ' culture like CurrentSessionExitCode.
        Me.Sections("CommandLine").Sections("Sessions").Sections(session).Settings("ExitCode").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
    End Sub

#Region "User Interface Settings"

    Public Property MainUserInterfaceWidth As Double Implements IApplicationSettings.MainUserInterfaceWidth
        Get
            Dim v As String = Me.Sections("UserInterface").Settings("Width").Value
            Dim result As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                ' The result is 0 when the text is empty or does not parse, since TryParse also
                ' sets result to 0 on failure. Both parsing and the setter's ToString use the
                ' current culture, unlike the invariant-culture Boolean settings.
                Double.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Double)
            ' Written with the current culture: under a culture with a decimal comma, 1024.5
            ' becomes "1024,5". The getter parses with that same culture.
            Me.Sections("UserInterface").Settings("Width").Value = value.ToString
        End Set
    End Property

    Public Property MainUserInterfaceHeight As Double Implements IApplicationSettings.MainUserInterfaceHeight
        Get
            ' Same parsing and 0 default as MainUserInterfaceWidth, read from the Height setting.
            Dim v As String = Me.Sections("UserInterface").Settings("Height").Value
            Dim result As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Settings("Height").Value = value.ToString
        End Set
    End Property

    Public Property MainUserInterfaceTop As Double Implements IApplicationSettings.MainUserInterfaceTop
        Get
            ' Same parsing and 0 default as MainUserInterfaceWidth, read from the Top setting.
            Dim v As String = Me.Sections("UserInterface").Settings("Top").Value
            Dim result As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Settings("Top").Value = value.ToString
        End Set
    End Property
    Public Property MainUserInterfaceLeft As Double Implements IApplicationSettings.MainUserInterfaceLeft
        Get
            ' Same parsing and 0 default as MainUserInterfaceWidth, read from the Left setting.
            Dim v As String = Me.Sections("UserInterface").Settings("Left").Value
            Dim result As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Settings("Left").Value = value.ToString
        End Set
    End Property

    Public Property HideThemeSelector As Boolean
        Get
            Dim hideThemeSelectorText As String = Me.Sections("OptionsMode").Settings("HideThemeSelector").Value

            ' In the OptionsMode section. Defaults to True when the text is empty, so the selector
            ' stays hidden until "False" is stored.
            Dim hide As Boolean = If(String.IsNullOrEmpty(hideThemeSelectorText), True, Convert.ToBoolean(hideThemeSelectorText, CultureInfo.InvariantCulture))

            Return hide
        End Get
        Set(value As Boolean)
            Me.Sections("OptionsMode").Settings("HideThemeSelector").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property Theme As String Implements IApplicationSettings.Theme
        Get
            Dim v As String = Me.Sections("UserInterface").Settings("Theme").Value

            ' Empty text and "Legacy" (exact case) both read as "Classic", and other text is
            ' returned as stored. The setter does no mapping, so setting "Legacy" stores "Legacy"
            ' and reads it back as "Classic".
            Return If(String.IsNullOrEmpty(v) OrElse v = "Legacy", "Classic", v)
        End Get
        Set(value As String)
            Me.Sections("UserInterface").Settings("Theme").Value = value
        End Set
    End Property

    Public Property ShowRecentlyUsedProfiles As Boolean
        Get
            Dim showRecentlyUsedProfilesText As String = Me.Sections("UserInterface").Settings("ShowRecentlyUsedProfiles").Value

            ' Defaults to True when the text is empty. Text other than True or False throws
            ' FormatException.
            Dim show As Boolean = If(String.IsNullOrEmpty(showRecentlyUsedProfilesText), True, Convert.ToBoolean(showRecentlyUsedProfilesText, CultureInfo.InvariantCulture))

            Return show
        End Get
        Set(value As Boolean)
            Me.Sections("UserInterface").Settings("ShowRecentlyUsedProfiles").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ShowProfileOptions As Boolean Implements IApplicationSettings.ShowProfileOptions
        Get
            Dim showProfileOptionsText As String = Me.Sections("UserInterface").Settings("ShowProfileOptions").Value

            ' Defaults to False when the text is empty. Text other than True or False throws
            ' FormatException.
            Dim show As Boolean = If(String.IsNullOrEmpty(showProfileOptionsText), False, Convert.ToBoolean(showProfileOptionsText, CultureInfo.InvariantCulture))

            Return show
        End Get
        Set(value As Boolean)
            Me.Sections("UserInterface").Settings("ShowProfileOptions").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property TaskWindowWidth As Double
        Get
            ' Task window geometry lives in the TaskWindow subsection of UserInterface. Its Width,
            ' Height, Top and Left keys therefore do not clash with the main window's settings of
            ' the same names.
            Dim v As String = Me.Sections("UserInterface").Sections("TaskWindow").Settings("Width").Value
            Dim result As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Sections("TaskWindow").Settings("Width").Value = value.ToString
        End Set
    End Property

    Public Property TaskWindowHeight As Double
        Get
            ' Same 0 default and current-culture parsing as TaskWindowWidth.
            Dim v As String = Me.Sections("UserInterface").Sections("TaskWindow").Settings("Height").Value
            Dim result As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Sections("TaskWindow").Settings("Height").Value = value.ToString
        End Set
    End Property

    Public Property TaskWindowTop As Double
        Get
            ' Same 0 default and current-culture parsing as TaskWindowWidth.
            Dim v As String = Me.Sections("UserInterface").Sections("TaskWindow").Settings("Top").Value
            Dim result As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Sections("TaskWindow").Settings("Top").Value = value.ToString
        End Set
    End Property
    Public Property TaskWindowLeft As Double
        Get
            ' Same 0 default and current-culture parsing as TaskWindowWidth.
            Dim v As String = Me.Sections("UserInterface").Sections("TaskWindow").Settings("Left").Value
            Dim result As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, result)
            End If

            Return result
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Sections("TaskWindow").Settings("Left").Value = value.ToString
        End Set
    End Property

    Public Property SaveAsDialogSetTextMode As Integer
        Get
            Dim v As String = Me.Sections("SaveAsDialog").Settings("SetTextMode").Value

            ' 31 is used only when the text is empty. Unreadable text makes TryParse set the value
            ' to 0, and no range check is applied.
            Dim timeout As Integer = 31

            If Not String.IsNullOrEmpty(v) Then
                Integer.TryParse(v, timeout)
            End If

            Return timeout
        End Get
        Set(value As Integer)
            Me.Sections("SaveAsDialog").Settings("SetTextMode").Value = value.ToString()
        End Set
    End Property

    Public Property SaveAsDialogDirectoryNameDelay As Integer
        Get
            ' 100 is both the default and a floor for stored values. "50" gives 100 and "250"
            ' gives 250. Unreadable text, which TryParse turns into 0, also gives 100.
            Dim baseDelay As Integer = 100

            Dim v As String = Me.Sections("SaveAsDialog").Settings("DirectoryNameDelay").Value

            Dim delay As Integer = baseDelay

            If Not String.IsNullOrEmpty(v) Then
                Integer.TryParse(v, delay)
                If delay < baseDelay Then
                    delay = baseDelay
                End If
            End If

            Return delay
        End Get
        Set(value As Integer)
            ' Stores the value without clamping, so setting 50 stores "50", which reads back as
            ' 100.
            Me.Sections("SaveAsDialog").Settings("DirectoryNameDelay").Value = value.ToString()
        End Set
    End Property

#Region "Profile Wizard"
    Public Property ProfileWizardWidth As Double
        Get
            ' Profile wizard geometry has its own ProfileWizard section. It uses the same 0
            ' default and current-culture parsing as the other window sizes.
            Dim v As String = Me.Sections("ProfileWizard").Settings("Width").Value
            Dim _ProfileWizardWidth As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, _ProfileWizardWidth)
            End If

            Return _ProfileWizardWidth
        End Get
        Set(value As Double)
            Me.Sections("ProfileWizard").Settings("Width").Value = value.ToString
        End Set
    End Property

    Public Property ProfileWizardHeight As Double
        Get
            ' Same 0 default and parsing as ProfileWizardWidth.
            Dim v As String = Me.Sections("ProfileWizard").Settings("Height").Value
            Dim _ProfileWizardHeight As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, _ProfileWizardHeight)
            End If

            Return _ProfileWizardHeight
        End Get
        Set(value As Double)
            Me.Sections("ProfileWizard").Settings("Height").Value = value.ToString
        End Set
    End Property

    Public Property ProfileWizardTop As Double
        Get
            ' Same 0 default and parsing as ProfileWizardWidth.
            Dim v As String = Me.Sections("ProfileWizard").Settings("Top").Value
            Dim _ProfileWizardTop As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, _ProfileWizardTop)
            End If

            Return _ProfileWizardTop
        End Get
        Set(value As Double)
            Me.Sections("ProfileWizard").Settings("Top").Value = value.ToString
        End Set
    End Property

    Public Property ProfileWizardLeft As Double
        Get
            ' Same 0 default and parsing as ProfileWizardWidth.
            Dim v As String = Me.Sections("ProfileWizard").Settings("Left").Value
            Dim _ProfileWizardLeft As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, _ProfileWizardLeft)
            End If

            Return _ProfileWizardLeft
        End Get
        Set(value As Double)
            Me.Sections("ProfileWizard").Settings("Left").Value = value.ToString
        End Set
    End Property

#End Region

#End Region

    Public Property ShowTableView As Boolean
        Get
            Dim showTableViewText As String = Me.Sections("DocumentManagerMode").Settings("ShowTableView").Value

            ' In DocumentManagerMode. Empty text gives False, and text other than True or False
            ' throws FormatException.
            Dim show As Boolean = If(String.IsNullOrEmpty(showTableViewText), False, Convert.ToBoolean(showTableViewText, CultureInfo.InvariantCulture))

            Return show
        End Get
        Set(value As Boolean)
            Me.Sections("DocumentManagerMode").Settings("ShowTableView").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property DetachTableView As Boolean
        Get
            Dim detachTableViewText As String = Me.Sections("DocumentManagerMode").Settings("DetachTableView").Value

            ' Empty text gives False. The value is stored apart from ShowTableView, and nothing
            ' here links the two.
            Dim detach As Boolean = If(String.IsNullOrEmpty(detachTableViewText), False, Convert.ToBoolean(detachTableViewText, CultureInfo.InvariantCulture))

            Return detach
        End Get
        Set(value As Boolean)
            Me.Sections("DocumentManagerMode").Settings("DetachTableView").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ShowConfigurationTabByDefault As Boolean
        Get
            Dim showConfigurationTabByDefaultText As String = Me.Sections("DocumentManagerMode").Settings("ShowConfigurationTabByDefault").Value

            ' Empty text gives False. Text other than True or False throws FormatException.
            Dim show As Boolean = If(String.IsNullOrEmpty(showConfigurationTabByDefaultText), False, Convert.ToBoolean(showConfigurationTabByDefaultText, CultureInfo.InvariantCulture))

            Return show
        End Get
        Set(value As Boolean)
            Me.Sections("DocumentManagerMode").Settings("ShowConfigurationTabByDefault").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ShowIncludeDrawingDialogOnSaveAs As Boolean
        Get
            Dim showIncludeDrawingDialogOnSaveAsText As String = Me.Sections("DocumentManagerMode").Settings("ShowIncludeDrawingDialogOnSaveAs").Value

            ' Empty text gives True, so the dialog shows until "False" is stored.
            Dim showDialog As Boolean = If(String.IsNullOrEmpty(showIncludeDrawingDialogOnSaveAsText), True, Convert.ToBoolean(showIncludeDrawingDialogOnSaveAsText, CultureInfo.InvariantCulture))

            Return showDialog
        End Get
        Set(value As Boolean)
            Me.Sections("DocumentManagerMode").Settings("ShowIncludeDrawingDialogOnSaveAs").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ShowCloseDocumentsWarningInExportMode As Boolean
        Get
            Dim showCloseDocumentsWarningInExportModeText As String = Me.Sections("ExportMode").Settings("ShowCloseDocumentsWarningInExportMode").Value

            ' In the ExportMode section. Empty text gives True, so the warning shows until "False"
            ' is stored.
            Dim showWarning As Boolean = If(String.IsNullOrEmpty(showCloseDocumentsWarningInExportModeText), True, Convert.ToBoolean(showCloseDocumentsWarningInExportModeText, CultureInfo.InvariantCulture))

            Return showWarning
        End Get
        Set(value As Boolean)
            Me.Sections("ExportMode").Settings("ShowCloseDocumentsWarningInExportMode").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property IncludeDrawingOnSaveAs As Boolean
        Get
            Dim text As String = Me.Sections("DocumentManagerMode").Settings("IncludeDrawingOnSaveAs").Value

            ' Empty text gives True. This is stored separately from
            ' ShowIncludeDrawingDialogOnSaveAs, so one can be changed without the other.
            Dim value As Boolean = If(String.IsNullOrEmpty(text), True, Convert.ToBoolean(text, CultureInfo.InvariantCulture))

            Return value
        End Get
        Set(value As Boolean)
            Me.Sections("DocumentManagerMode").Settings("IncludeDrawingOnSaveAs").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property SuppressListSynchronizationFailedMessage As Boolean
        Get
            Dim text As String = Me.Sections("Application").Settings("SuppressListSynchronizationFailedMessage").Value

            ' In the Application section. Empty text gives False. Text other than True or False
            ' throws FormatException.
            Dim value As Boolean = If(String.IsNullOrEmpty(text), False, Convert.ToBoolean(text, CultureInfo.InvariantCulture))

            Return value
        End Get
        Set(value As Boolean)
            Me.Sections("Application").Settings("SuppressListSynchronizationFailedMessage").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

#Region "Detached Table View"
    Public Property DetachedTableViewWidth As Double
        Get
            ' The detached table view has its own DetachedTableView subsection of UserInterface.
            ' It uses the same 0 default and current-culture parsing as the other window geometry.
            Dim v As String = Me.Sections("UserInterface").Sections("DetachedTableView").Settings("Width").Value
            Dim value As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, value)
            End If

            Return value
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Sections("DetachedTableView").Settings("Width").Value = value.ToString
        End Set
    End Property

    Public Property DetachedTableViewHeight As Double
        Get
            ' Same 0 default and parsing as DetachedTableViewWidth.
            Dim v As String = Me.Sections("UserInterface").Sections("DetachedTableView").Settings("Height").Value
            Dim value As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, value)
            End If

            Return value
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Sections("DetachedTableView").Settings("Height").Value = value.ToString
        End Set
    End Property

    Public Property DetachedTableViewTop As Double
        Get
            ' Same 0 default and parsing as DetachedTableViewWidth.
            Dim v As String = Me.Sections("UserInterface").Sections("DetachedTableView").Settings("Top").Value
            Dim value As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, value)
            End If

            Return value
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Sections("DetachedTableView").Settings("Top").Value = value.ToString
        End Set
    End Property
    Public Property DetachedTableViewLeft As Double
        Get
            ' Same 0 default and parsing as DetachedTableViewWidth.
            Dim v As String = Me.Sections("UserInterface").Sections("DetachedTableView").Settings("Left").Value
            Dim value As Double = 0

            If Not String.IsNullOrEmpty(v) Then
                Double.TryParse(v, value)
            End If

            Return value
        End Get
        Set(value As Double)
            Me.Sections("UserInterface").Sections("DetachedTableView").Settings("Left").Value = value.ToString
        End Set
    End Property
#End Region

#Region "List Editor"
    Public Property ListEditorExecutable As String
        Get
            Dim fileName As String = Me.Sections("DocumentManagerMode").Settings("ListEditorExecutable").Value

            Dim executable As String

            ' Falls back to "Notepad.exe" when nothing is stored or File.Exists returns False.
            ' File.Exists resolves a relative name against the current directory and does not
            ' search PATH, so a bare program name that is not in the current directory also falls
            ' back.
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then
                executable = "Notepad.exe"
            Else
                executable = fileName
            End If

            Return executable
        End Get
        Set(value As String)
            ' The setter stores the text unchecked. The existence test runs on every read, so the
            ' value returned can change as files appear or vanish.
            Me.Sections("DocumentManagerMode").Settings("ListEditorExecutable").Value = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Writes the settings through the base class's WriteToRegistry. EnableObveVikAddIn
    ''' writes to the registry directly and does not need this call.
    ''' </summary>
    Public Overloads Sub Save() Implements IApplicationSettings.Save
        MyBase.WriteToRegistry()
    End Sub

End Class

End Namespace
