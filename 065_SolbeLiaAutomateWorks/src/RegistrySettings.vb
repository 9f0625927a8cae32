' Exposes application settings as typed properties over named sections ("Security", "General",
' "PdmWorksWorkgroup", "UserInterface", "Copy") of the inherited SettingResource store. Each
' getter reads the string Value of one named setting. Numeric, boolean, enum and Version
' properties parse that string and substitute a default when it is empty, and setters turn the
' typed value back into a string. Several properties implement IApplicationSettings, while others
' are reachable only through this class. Save is the only member here that calls WriteToRegistry.
Imports System.Xml.Linq
Imports SolbeLia.Library.Settings
Imports SolbeLia.Interfaces.Application

Partial Public Class RegistrySettings
    Inherits SettingResource
    Implements IApplicationSettings

    ''' <summary>
    ''' Hands the XML element to the SettingResource constructor unchanged and initializes nothing
    ''' of its own.
    ''' </summary>
    Public Sub New(ByVal source As XElement)
        MyBase.New(source)

    End Sub

    ''' <summary>
    ''' Relies entirely on the parameterless SettingResource constructor and adds no setup.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#Region "Security"

    
#Region "LicenseFileDirectoryName"

    ''' <summary>
    ''' The stored string is returned and written as is, with no path validation or normalization,
    ''' so an empty setting reaches callers as it was stored.
    ''' </summary>
    Public Property LicenseFileDirectoryName() As String Implements IApplicationSettings.LicenseFileDirectoryName


        Get
            Return Me.Sections("Security").Settings("LicenseFileDirectoryName").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("Security").Settings("LicenseFileDirectoryName").Value = value
        End Set
    End Property
#End Region

#Region "ActivactionServerUrl"
    
    ''' <summary>
    ''' Gets or sets the url of the activation server that is used 
    ''' for activation.
    ''' </summary>
    Public Property ActivationServerUrl() As String


        Get
            ' This property has no Implements clause, so code working through IApplicationSettings
            ' cannot reach it.
            Return Me.Sections("Security").Settings("ActivationServerUrl").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("Security").Settings("ActivationServerUrl").Value = value
        End Set
    End Property
#End Region

#Region "LicenseManagerHostId"


    ''' <summary>
    ''' Gets or sets the license manager's Host ID.
    ''' </summary>
    Public Property LicenseManagerHostId() As String Implements IApplicationSettings.LicenseManagerHostId


        Get
            Return Me.Sections("Security").Settings("LicenseManagerHostId").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("Security").Settings("LicenseManagerHostId").Value = value
        End Set
    End Property


#End Region

#Region "LicenseSource"

    ''' <summary>
    ''' Gets or sets the LicenseSource indicating where license files
    ''' are stored.
    ''' </summary>
    Public Property LicenseSource() As LicenseSource Implements IApplicationSettings.LicenseSource
        Get
            ' The raw string must be a LicenseSource member name or a numeric value for the parse
            ' below to succeed.
            Dim stringValue As String = Me.Sections("Security").Settings("LicenseSource").Value

            ' An empty setting maps to the enum member whose value is 0, so a fresh store reads as
            ' that member instead of failing.
            If String.IsNullOrEmpty(stringValue) Then
                Return 0
            Else
                ' Enum.Parse is case-sensitive here and throws on an unknown name, for example a
                ' misspelt member, so a hand-edited bad value surfaces as an exception. The CInt
                ' result is converted back to LicenseSource on return.
                Return CInt([Enum].Parse(GetType(LicenseSource), stringValue))
            End If

        End Get
        Set(ByVal value As LicenseSource)

            ' ToString writes the member name, which Enum.Parse in the getter reads back, so a get
            ' after a set returns the same member.
            Me.Sections("Security").Settings("LicenseSource").Value = value.ToString()
        End Set
    End Property
#End Region

#Region "LicenseManagerUrl"

    ''' <summary>
    ''' Gets or sets the license manager's URL.
    ''' </summary>
    Public Property LicenseManagerUrl() As String
        Get
            Return Me.Sections("Security").Settings("LicenseManagerUrl").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("Security").Settings("LicenseManagerUrl").Value = value
        End Set
    End Property
#End Region

#Region "LicenseManagerPort"
    ''' <summary>
    ''' Used when the stored port is empty, not an integer, or zero.
    ''' </summary>
    Private Const DEFAULT_LICENSE_MANAGER_PORT As Integer = 25735
   
    ''' <summary>
    ''' Gets or sets the license manager's startup port.
    ''' </summary>
    Public Property LicenseManagerPort() As Int32 Implements IApplicationSettings.LicenseManagerPort

        Get
            Dim stringValue As String = _
             Me.Sections("Security").Settings("LicenseManagerPort").Value

            ' The default is set before parsing so that an empty string skips TryParse and keeps
            ' it.
            Dim intPortValue As Integer = DEFAULT_LICENSE_MANAGER_PORT

            If Not String.IsNullOrEmpty(stringValue) Then
                ' On failure TryParse overwrites the default with 0, so "abc" leaves intPortValue
                ' at 0 at this point.
                Int32.TryParse(stringValue, intPortValue)
            End If

            ' This catches both a stored "0" and the 0 left by a failed parse. For example "8080"
            ' gives 8080, while "", "abc" and "0" all give 25735. Negative numbers are not caught
            ' and pass through.
            If intPortValue = 0 Then
                intPortValue = DEFAULT_LICENSE_MANAGER_PORT
            End If

            Return intPortValue
        End Get
        Set(ByVal value As Int32)

            Me.Sections("Security").Settings("LicenseManagerPort").Value = value.ToString()
        End Set

    End Property
#End Region

#Region "ActivationCode"
    
    ''' <summary>
    ''' Gets or sets the activation code.
    ''' </summary>
    Public Property ActivationCode() As String Implements IApplicationSettings.ActivationCode


        Get
            Return Me.Sections("Security").Settings("ActivationCode").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("Security").Settings("ActivationCode").Value = value
        End Set
    End Property
#End Region

#End Region

    ''' <summary>
    ''' Gets or sets the COM server name to use for
    ''' accessing SolidWorks API 
    ''' </summary>
    Public Property SolidWorksProgIdToUse() As String


        Get
            Return Me.Sections("General").Settings("SolidWorksProgIdToUse").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("General").Settings("SolidWorksProgIdToUse").Value = value
        End Set
    End Property


    ''' <summary>
    ''' The language string is stored and returned without checking that it names a valid culture.
    ''' </summary>
    Public Property Language() As String Implements IApplicationSettings.Language

        Get
            Return Me.Sections("General").Settings("Language").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("General").Settings("Language").Value = value
        End Set
    End Property

#Region "Project"

#Region "ActiveProject"
    ''' <summary>
    ''' Gets or sets the full path of the active project
    ''' </summary>
    Public Property ActiveProject() As String

        Get
            ' Only the path text is kept. Whether the file exists is not checked here.
            Return Me.Sections("General").Settings("ActiveProject").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("General").Settings("ActiveProject").Value = value
        End Set
    End Property
#End Region

#Region "ProjectDirectoryName"
    Public Property ProjectDirectoryName() As String

        Get
            Return Me.Sections("General").Settings("ProjectDirectoryName").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("General").Settings("ProjectDirectoryName").Value = value
        End Set
    End Property
#End Region

#Region "ProjectTemplateDirectoryName"
    Public Property ProjectTemplateDirectoryName() As String


        Get
            Return Me.Sections("General").Settings("ProjectTemplateDirectoryName").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("General").Settings("ProjectTemplateDirectoryName").Value = value
        End Set
    End Property
#End Region

#End Region

#Region "PdmWorksWorkgroup"

    ''' <summary>
    ''' Defaults for the two PDMWorks ports, applied only when the stored string is empty.
    ''' </summary>
    Private Const DEFAULT_REQUEST_PORT As Integer = 40000
    Private Const DEFAULT_DATA_PORT As Integer = 30000

#Region "WorkgroupUserName"
    ''' <summary>
    ''' The storage keys in the "PdmWorksWorkgroup" section are shorter than the property names
    ''' ("UserName", "Password", "VaultComputerName", "RequestPort", "DataPort"). Renaming a key
    ''' would stop existing stored values from being read.
    ''' </summary>
    Public Property PdmWorksUserName() As String
        Get
            Return Me.Sections("PdmWorksWorkgroup").Settings("UserName").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("PdmWorksWorkgroup").Settings("UserName").Value = value
        End Set
    End Property
#End Region

#Region "WorkgroupPassword"
    ''' <summary>
    ''' The password passes through this property unchanged, in the same string form as the other
    ''' settings.
    ''' </summary>
    Public Property PdmWorksPassword() As String
        Get
            Return Me.Sections("PdmWorksWorkgroup").Settings("Password").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("PdmWorksWorkgroup").Settings("Password").Value = value
        End Set
    End Property
#End Region

#Region "PdmWorksVaultComputerName"
    Public Property PdmWorksVaultComputerName() As String
        Get
            Return Me.Sections("PdmWorksWorkgroup").Settings("VaultComputerName").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("PdmWorksWorkgroup").Settings("VaultComputerName").Value = value
        End Set
    End Property
#End Region

#Region "PdmWorksRequestPort"
    Public Property PdmWorksRequestPort() As Int32
        Get
            Dim stringValue As String = _
             Me.Sections("PdmWorksWorkgroup").Settings("RequestPort").Value

            ' The default survives only when the stored string is empty.
            Dim intPortValue As Integer = DEFAULT_REQUEST_PORT

            If Not String.IsNullOrEmpty(stringValue) Then
                ' There is no zero check as in LicenseManagerPort, so "abc" makes TryParse store 0
                ' and the getter returns 0, not 40000.
                Int32.TryParse(stringValue, intPortValue)
            End If

            Return intPortValue
        End Get
        Set(ByVal value As Int32)

            Me.Sections("PdmWorksWorkgroup").Settings("RequestPort").Value = value.ToString()
        End Set
    End Property
#End Region

#Region "PdmWorksDataPort"
    Public Property PdmWorksDataPort() As Int32
        Get
            Dim stringValue As String = _
             Me.Sections("PdmWorksWorkgroup").Settings("DataPort").Value

            ' As with the request port, 30000 is kept only for an empty string.
            Dim intPortValue As Integer = DEFAULT_DATA_PORT

            If Not String.IsNullOrEmpty(stringValue) Then
                ' A non-numeric value such as "x" returns 0, because TryParse writes 0 on failure.
                Int32.TryParse(stringValue, intPortValue)
            End If

            Return intPortValue
        End Get
        Set(ByVal value As Int32)

            Me.Sections("PdmWorksWorkgroup").Settings("DataPort").Value = value.ToString()
        End Set
    End Property
#End Region

#End Region

#Region "Templates"

    ''' <summary>
    ''' Although inside the Templates region, this setting and the next are stored in the "General"
    ''' section.
    ''' </summary>
    Public Property PreviousTemplateFileName() As String
        Get
            Return Me.Sections("General").Settings("PreviousTemplateFileName").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("General").Settings("PreviousTemplateFileName").Value = value
        End Set
    End Property
    ''' <summary>
    ''' It is stored and returned as given, like PreviousTemplateFileName.
    ''' </summary>
    Public Property PreviousConfiguratorFileName As String
        Get
            Return Me.Sections("General").Settings("PreviousConfiguratorFileName").Value
        End Get
        Set(value As String)
            Me.Sections("General").Settings("PreviousConfiguratorFileName").Value = value

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the application
    ''' should check for updates
    ''' </summary>
    Public Property CheckForUpdates() As Boolean
        Get
            Dim stringValue As String = _
             Me.Sections("General").Settings("CheckForUpdates").Value

            ' An empty setting means updates are checked, so a fresh store defaults to True.
            If String.IsNullOrEmpty(stringValue) Then
                Return True
            Else
                ' Convert.ToBoolean accepts "True" or "False" in any letter case and throws
                ' FormatException for other text such as "yes" or "1".
                Return Convert.ToBoolean(stringValue, _
                                         System.Globalization.CultureInfo.InvariantCulture)
            End If

        End Get
        Set(ByVal value As Boolean)

            ' Writes "True" or "False", which the getter above parses back.
            Me.Sections("General").Settings("CheckForUpdates").Value = _
             Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the interval in days at which the application checks for updates
    ''' </summary>
    Public Property UpdateCheckerInterval() As Double
        Get
            ' The storage key "UpdateCheckInterval" differs from the property name.
            Dim stringValue As String = _
             Me.Sections("General").Settings("UpdateCheckInterval").Value

            ' A default of one day applies when the setting is empty.
            Dim value As Double = 1.0

            If Not String.IsNullOrEmpty(stringValue) Then
                ' Parsing uses the current culture, as does ToString in the setter, so both sides
                ' follow the same culture. A failed parse leaves 0, not 1.0.
                Double.TryParse(stringValue, value)
            End If

            Return value
        End Get
        Set(ByVal value As Double)

            Me.Sections("General").Settings("UpdateCheckInterval").Value = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating the version that the user
    ''' wants to skip
    ''' </summary>
    Public Property UpdateCheckerSkipVersion() As Version

        Get

            ' An empty string stands for no skipped version.
            Dim stringValue As String = Me.Sections("General").Settings("UpdateCheckerSkipVersion").Value

            If String.IsNullOrEmpty(stringValue) Then
                Return Nothing
            Else
                Dim versionValue As Version

                versionValue = New Version(stringValue)

                Return versionValue
            End If

        End Get
        Set(ByVal value As Version)

            ' Nothing is stored as an empty string, which the getter turns back into Nothing, so
            ' clearing the skipped version round-trips.
            If value Is Nothing Then
                Me.Sections("General").Settings("UpdateCheckerSkipVersion").Value = String.Empty
            Else
                Me.Sections("General").Settings("UpdateCheckerSkipVersion").Value = value.ToString()
            End If
        End Set
    End Property

#End Region

#Region "UserInterface"


#Region "Main"
#Region "MainUserInterfaceWidth"
    ''' <summary>
    ''' The four window-geometry properties use the short keys "Width", "Height", "Top" and "Left"
    ''' in the "UserInterface" section.
    ''' </summary>
    Public Property MainUserInterfaceWidth() As Double Implements IApplicationSettings.MainUserInterfaceWidth


        Get
            Dim stringValue As String = Me.Sections("UserInterface").Settings("Width").Value

            ' There is no fallback size, so 0 stands for an empty or unreadable setting as well as
            ' a real zero.
            Dim doubleValue As Double = 0
            If Not String.IsNullOrEmpty(stringValue) Then
                ' TryParse uses the current culture and yields 0 on failure, matching the initial
                ' value.
                Double.TryParse(stringValue, doubleValue)
            End If

            Return doubleValue
        End Get
        Set(ByVal value As Double)

            ' It formats with the current culture, the same culture the getter parses with.
            Me.Sections("UserInterface").Settings("Width").Value = value.ToString()

        End Set
    End Property
#End Region

#Region "MainUserInterfaceHeight"

    ''' <summary>
    ''' Height follows the same rules as Width: 0 when the value is empty or unparsable.
    ''' </summary>
    Public Property MainUserInterfaceHeight() As Double Implements IApplicationSettings.MainUserInterfaceHeight
        Get
            Dim stringValue As String = Me.Sections("UserInterface").Settings("Height").Value

            Dim doubleValue As Double = 0
            If Not String.IsNullOrEmpty(stringValue) Then
                Double.TryParse(stringValue, doubleValue)
            End If

            Return doubleValue
        End Get
        Set(ByVal value As Double)

            Me.Sections("UserInterface").Settings("Height").Value = _
                value.ToString()
        End Set
    End Property

#End Region

#Region "MainUserInterfaceTop"

    ''' <summary>
    ''' The top position defaults to 0 when it is missing or unreadable.
    ''' </summary>
    Public Property MainUserInterfaceTop() As Double Implements IApplicationSettings.MainUserInterfaceTop
        Get
            Dim stringValue As String = Me.Sections("UserInterface").Settings("Top").Value

            Dim doubleValue As Double = 0
            If Not String.IsNullOrEmpty(stringValue) Then
                Double.TryParse(stringValue, doubleValue)
            End If

            Return doubleValue
        End Get
        Set(ByVal value As Double)

            Me.Sections("UserInterface").Settings("Top").Value = value.ToString()
        End Set
    End Property

#End Region

#Region "MainUserInterfaceLeft"
    ''' <summary>
    ''' The left position defaults to 0 in the same way as Top.
    ''' </summary>
    Public Property MainUserInterfaceLeft() As Double Implements IApplicationSettings.MainUserInterfaceLeft
        Get
            Dim stringValue As String = Me.Sections("UserInterface").Settings("Left").Value

            Dim doubleValue As Double = 0
            If Not String.IsNullOrEmpty(stringValue) Then
                Double.TryParse(stringValue, doubleValue)
            End If

            Return doubleValue
        End Get
        Set(ByVal value As Double)

            Me.Sections("UserInterface").Settings("Left").Value = value.ToString()
        End Set
    End Property
#End Region
#End Region


#End Region

#Region "Copy"

#Region "ActiveCopyPropfile"


    ''' <summary>
    ''' The property name is spelled "Propfile", but the storage key is "ActiveCopyProfile". Callers
    ''' use the first and the stored data uses the second.
    ''' </summary>
    Public Property ActiveCopyPropfile() As String
        Get
            Return Me.Sections("Copy").Settings("ActiveCopyProfile").Value
        End Get
        Set(ByVal value As String)

            Me.Sections("Copy").Settings("ActiveCopyProfile").Value = value
        End Set
    End Property
#End Region

#End Region

#Region "Debug"

#Region "ShowDebugMenu"

    Public Property ShowDebugMenu() As Boolean
        Get
            ' The menu stays hidden unless the setting explicitly parses as true.
            Dim showMenu As Boolean = False

            ' This is read from "General", not from a debug section.
            Dim stringValue As String = Me.Sections("General").Settings("ShowDebugMenu").Value

            If Not String.IsNullOrEmpty(stringValue) Then
                ' Boolean.TryParse accepts "true" or "false" in any case. Any other text leaves
                ' showMenu False.
                Boolean.TryParse(stringValue, showMenu)
            End If

            Return showMenu
        End Get
        Set(ByVal value As Boolean)

            ' Writes "True" or "False", which Boolean.TryParse in the getter reads back.
            Me.Sections("General").Settings("ShowDebugMenu").Value = _
             value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property
#End Region

#End Region

    ''' <summary>
    ''' All persistence goes through the inherited WriteToRegistry. Setters only change the Value of
    ''' the in-store setting, and this method is what IApplicationSettings callers invoke to write
    ''' them.
    ''' </summary>
    Public Sub Save() Implements IApplicationSettings.Save
        Me.WriteToRegistry()
    End Sub

End Class
