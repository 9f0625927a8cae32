Imports System.Net.Security
Imports SolbeLia.Interfaces.Security

''' <summary>
''' Mirrors the licence members of IApplicationSettings so the view can edit them before
''' activating: Source, ActivationServerUri, LicenseManagerHostName, LicenseManagerPort,
''' LicenseManagerHostId, LicenseFileDirectoryName and ActivationCode. These are read-write even
''' where the comments say only Gets. The Source setter throws ArgumentException for a value
''' outside LicenseSource, because an enum variable can hold any integer cast to it.
''' LicenseIsValidMessage is also settable. ExpirationDate and LicenseType are strings ready for
''' display rather than typed values. License gives the underlying object when more detail is
''' needed. Each command is an ICommandPresenter, so it also works as a WPF ICommand. A view can
''' bind buttons directly to ActivateLicense, ReleaseLicense, BorrowRoamingLicense and the
''' directory and clipboard commands.
''' </summary>
Public Interface IActivationManagerPresenter
    Inherits IPresenter

    ''' <summary>
    ''' Gets or sets the status message.
    ''' </summary>
    ''' <value>
    ''' The status.
    ''' </value>
    Property Message As String

    ''' <summary>
    ''' Gets the status message.
    ''' </summary>
    ''' <value>
    ''' The status.
    ''' </value>
    Property LicenseIsValidMessage As String

    ''' <summary>
    ''' Gets or sets the local host ID.
    ''' </summary>
    ''' <value>
    ''' The local host ID.
    ''' </value>
    Property LocalHostId As String

    ''' <summary>
    ''' Gets or sets the license manager's host ID.
    ''' </summary>
    ''' <value>
    ''' The license manager host ID.
    ''' </value>
    Property LicenseManagerHostId As String

    ''' <summary>
    ''' Gets or sets the active license source.
    ''' </summary>
    ''' <value>
    ''' The active license source.
    ''' </value>
    ''' <exception cref="ArgumentException">
    ''' If the value is not one of the LicenseSource enumeration values.
    ''' </exception>
    Property Source As LicenseSource

    ''' <summary>
    ''' Gets the activation server URI.
    ''' </summary>
    Property ActivationServerUri As Uri

    ''' <summary>
    ''' Gets the license manager host name.
    ''' </summary>
    Property LicenseManagerHostName As String

    ''' <summary>
    ''' Gets the license manager port.
    ''' </summary>
    Property LicenseManagerPort As Integer

    ''' <summary>
    ''' Gets the license file directory name.
    ''' </summary>
    Property LicenseFileDirectoryName As String

    ''' <summary>
    ''' Gets the application's activation code.
    ''' </summary>
    Property ActivationCode As String

    ''' <summary>
    ''' Gets the requested license version (can be used to activate SOLIDWORKS Flow Simulation
    ''' without the baseline).
    ''' </summary>
    ReadOnly Property LicensedVersion As String

    ''' <summary>
    ''' Gets the baseline version of that the licensed version depends on (if any).
    ''' </summary>
    ReadOnly Property RequestedVersion As String

    ''' <summary>
    ''' Gets the license expiration date.
    ''' </summary>
    ReadOnly Property ExpirationDate As String

    ''' <summary>
    ''' Gets the license type.
    ''' </summary>
    ReadOnly Property LicenseType As String

    ''' <summary>
    ''' Gets a reference to the current license.
    ''' </summary>
    ReadOnly Property License As ILicense

    ''' <summary>
    ''' Gets a reference to the command used to open the license directory to explorer.
    ''' </summary>
    ReadOnly Property OpenLicenseDirectoryToExplorer As ICommandPresenter

    ''' <summary>
    ''' Gets a reference to the command used to display the license directory dialog.
    ''' </summary>
    ReadOnly Property BrowseForLicenseFileDirectory As ICommandPresenter

    ''' <summary>
    ''' Gets a reference to the command used to copy the host ID to the clipboard.
    ''' </summary>
    ReadOnly Property CopyHostIdToClipboard As ICommandPresenter

    ''' <summary>
    ''' Gets a reference to the command used to activate the license.
    ''' </summary>
    ReadOnly Property ActivateLicense As ICommandPresenter

    ''' <summary>
    ''' Gets a reference to the command used to release the license.
    ''' </summary>
    ReadOnly Property ReleaseLicense As ICommandPresenter

    ''' <summary>
    ''' Gets a reference to the command used to borrow a roaming license.
    ''' </summary>
    ReadOnly Property BorrowRoamingLicense As ICommandPresenter

End Interface
