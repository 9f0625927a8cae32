Imports SolbeLia.Interfaces.Security

''' <summary>
''' LicenseSourceFor is the default property, so settings(name) reads or writes the source for
''' that application. LicenseSource covers the current application only. ActivationCodeFor works
''' per application in the same way but is not a default property. The licence members group by
''' name: ActivationServerUri and ActivationCode, LicenseManagerHostName, LicenseManagerPort and
''' LicenseManagerHostId, and LicenseFileDirectoryName. The MainUserInterface members hold the
''' main window's size and position. Save writes the settings, and nothing in this contract says
''' the setters persist on their own.
''' </summary>
Public Interface IApplicationSettings

    ''' <summary>
    ''' Gets or sets the application license source.
    ''' </summary>
    Property LicenseSource As LicenseSource

    ''' <summary>
    ''' Gets or sets the license source for a specific application.
    ''' </summary>
    Default Property LicenseSourceFor(licensedApplicationName As String) As LicenseSource

    ''' <summary>
    ''' Gets or sets the location of the network license file directory.
    ''' </summary>
    Property LicenseFileDirectoryName As String

    ''' <summary>
    ''' Gets or sets the activation time-out.
    ''' </summary>
    ''' <value>
    ''' The activation time-out.
    ''' </value>
    Property ActivationTimeout As Integer

    ''' <summary>
    ''' Gets or sets the server.
    ''' </summary>
    Property ActivationServerUri As Uri

    ''' <summary>
    ''' Gets or sets the license activation code.
    ''' </summary>
    Property ActivationCode As String

    ''' <summary>
    ''' Gets or sets the license activation code for a specific
    ''' application.
    ''' </summary>
    Property ActivationCodeFor(licensedApplicationName As String) As String

    ''' <summary>
    ''' Gets or sets the license manager port.
    ''' </summary>
    Property LicenseManagerPort As Integer

    ''' <summary>
    ''' Gets or sets the license manager host name.
    ''' </summary>
    Property LicenseManagerHostName As String

    ''' <summary>
    ''' Gets or sets the license manager host ID.
    ''' </summary>
    Property LicenseManagerHostId As String

    ''' <summary>
    ''' Gets or sets the application's width.
    ''' </summary>
    Property MainUserInterfaceWidth As Double

    ''' <summary>
    ''' Gets or sets the application's height.
    ''' </summary>
    Property MainUserInterfaceHeight As Double

    ''' <summary>
    ''' Gets or sets the application window's top position.
    ''' </summary>
    Property MainUserInterfaceTop As Double

    ''' <summary>
    ''' Gets or sets the application window's left position.
    ''' </summary>
    Property MainUserInterfaceLeft As Double

    ''' <summary>
    ''' Gets or sets the language.
    ''' </summary>
    Property Language As String

    ''' <summary>
    ''' Gets or sets the application theme.
    ''' </summary>
    Property Theme As String

    ''' <summary>
    ''' Gets or sets a value to determine if the profile options should be shown.
    ''' </summary>
    Property ShowProfileOptions As Boolean

    ''' <summary>
    ''' Saves the settings.
    ''' </summary>
    Sub Save()

End Interface
