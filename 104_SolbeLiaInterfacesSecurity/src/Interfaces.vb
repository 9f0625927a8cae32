Imports System.Collections.Generic
Imports System.ComponentModel

''' <summary>
''' Represents the algorithm that is used to encrypt and decrypt data.
''' </summary>
Public Interface IEncryptionProvider

#Region "Methods"
    ''' <summary>
    ''' Encrypts the specified value.
    ''' </summary>
    ''' <param name="value">The value to be encrypted.</param>
    ''' <returns>A Base 64 encoded string of the encrypted value.</returns>
    Function Encrypt(ByVal value As String) As String

    ''' <summary>
    ''' Decrypts the specified value.
    ''' </summary>
    ''' <param name="value">The value to be decrypted.</param>
    ''' <returns>The value in plain text</returns>
    Function Decrypt(ByVal value As String) As String
#End Region

End Interface

''' <summary>
''' Represents a license.
''' </summary>
Public Interface ILicense
    Inherits IDisposable
    Inherits INotifyPropertyChanged


#Region "Methods"
    ''' <summary>
    ''' Checks out the license. 
    ''' </summary>
    ''' <exception cref="CheckoutFailedException">Whenever the license could not be checked out.</exception>
    ''' <remarks>If the license is of type <see cref="LicenseType.NodeLocked">LicenseType.NodeLocked</see>
    ''' or if the license is already checked out, calling this method does not affect the state of the license.
    ''' </remarks>
    Sub Checkout()

    ''' <summary>
    ''' Returns the license to the pool of available licenses. 
    ''' This call does not affect <see cref="LicenseType.NodeLocked">LicenseType.NodeLocked</see> licenses.
    ''' </summary>
    ''' <exception cref="System.ApplicationException">The license is remote and the connection times out.</exception>
    Sub Checkin()

    ''' <summary>
    ''' Refreshes and synchronizes license information with the license server.
    ''' </summary>
    ''' <exception cref="RefreshFailedException">Whenever the license fails to refresh.</exception>
    ''' <remarks>A <see cref="LicenseType.Invalid">LicenseType.Invalid</see> license is renewed and 
    ''' updated.
    ''' </remarks>
    Sub Refresh()

    ''' <summary>
    ''' Transfers the current floating license to a local stored <see cref="LicenseType.Roaming">LicenseType.Roaming</see>
    ''' license that lets the license holder to work when no network access is available.
    ''' </summary>
    ''' <param name="days">Specifies the number of days the roaming license can be useful.</param>
    ''' <exception cref="RoamingFailedException">Whenever the transfer fails.</exception>
    ''' <exception cref="System.NotSupportedException">Whenever the license is not a floating license.</exception>
    ''' <exception cref="ArgumentOutOfRangeException">Days is less or equal to zero or exceeds the number of days 
    ''' supported for that license.</exception>
    ''' <remarks>If checkout fails and Roam() is never invoked, then
    ''' <c>License.LicenseType</c> cannot return a value different from <see cref="LicenseType.Invalid">LicenseType.Invalid</see>.
    ''' </remarks>
    Sub Roam(ByVal days As Integer)

    ''' <summary>
    ''' Returns a roaming license to the license server.
    ''' </summary>
    ''' <param name="force">Forces the license to be released even if it has expired.</param>
    ''' <exception cref="RoamingFailedException">Whenever the return process fails.</exception>
    ''' <exception cref="System.NotSupportedException">Whenever the license is not a roaming license.</exception>
    ''' <exception cref="System.InvalidOperationException">Whenever the license is a valid roaming license.</exception>
    Sub ReturnRoaming(ByVal force As Boolean)

    ''' <summary>
    ''' Tries to activate the license using the specified activation key.
    ''' </summary>
    ''' <param name="activationKey">The key that indicates the activation code to use.</param>
    ''' <exception cref="ActivationFailedException">Whenever the activation process fails.</exception>
    Sub Activate(ByVal activationKey As String)

    ''' <summary>
    ''' Releases a license and renders it invalid.
    ''' </summary>
    ''' <exception cref="ReleaseFailedException">Whenever the process fails.</exception>
    Sub Release()
#End Region

#Region "Events"
    ''' <summary>
    ''' <b>Deprecated.</b> Triggered when an invalid action is attempted. For instance, 
    ''' a user attempts to modify a licensed component when the license has already 
    ''' expired or the license is floating and cannot be used.
    ''' WPF applications should handle a dedicated ViewModel property and display
    ''' results in a separate page.
    ''' Winforms applications should handle a ViewModel property and display
    ''' the message using a notification icon or a status message.
    ''' </summary>
    Event InvalidLicenseWarning As EventHandler(Of InvalidLicenseWarningEventArgs)

    ''' <summary>
    ''' Raised after the IsValid property has changed.
    ''' </summary>
    Event IsValidChanged As EventHandler
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the product that is licensed.
    ''' </summary>
    ReadOnly Property ProductName As String

    ''' <summary>
    ''' Gets a value of type <see cref="LicenseType"/> that indicates the current type 
    ''' of license.
    ''' </summary>
    ReadOnly Property LicenseType() As LicenseType

    ''' <summary>
    ''' Gets a value that indicates whether the license is valid or not. This value can
    ''' provide an indication of valid licenses that have been revoked and need to be
    ''' deleted.
    ''' </summary>
    ReadOnly Property IsValid() As Boolean

    ''' <summary>
    ''' Gets a value indicating the version requested.
    ''' </summary>
    ReadOnly Property RequestedVersion() As Version

    ''' <summary>
    ''' Gets a value that indicates the FULL version of the license.
    ''' The version is not required and can be null (Nothing in VB). A null
    ''' version indicates a permanent license.
    ''' </summary>
    ReadOnly Property LicensedVersion() As Version

    ''' <summary>
    ''' Gets the LicenseManager that has created the License.
    ''' </summary>
    ReadOnly Property Manager() As ILicenseManager

    ''' <summary>
    ''' Gets a value that indicates whether the license is permanent.
    ''' </summary>
    ReadOnly Property IsPermanent() As Boolean

    ''' <summary>
    ''' Gets the date when the license expires. Always null for <see cref="LicenseType.NodeLocked">LicenseType.NodeLocked</see>.
    ''' </summary>
    ReadOnly Property ExpirationDate() As Nullable(Of DateTime)

    ''' <summary>
    ''' Raised when a valid license becomes invalid.
    ''' </summary>
    Event LicenseTypeChanged As EventHandler(Of LicenseTypeChangedEventArgs)

    ''' <summary>
    ''' Allows to set an activation code when activating a floating or roaming license.
    ''' </summary>
    Event RequestActivating As EventHandler(Of RequestActivatingLicenseEventArgs)

    ''' <summary>
    ''' Gets a collection of all options that are stored in the license.
    ''' </summary>
    ReadOnly Property LicenseOptions() As IDictionary(Of String, String)
#End Region

End Interface

''' <summary>
''' Represents information about a product for which a license is owned.
''' </summary>
Public Interface IProductInfo

#Region "Properties"

    ''' <summary>
    ''' Gets the name of the product that is licensed.
    ''' </summary>
    ReadOnly Property ProductName As String

    ''' <summary>
    ''' Gets the number of licenses owned by the user.
    ''' </summary>
    ReadOnly Property LicenseCount As Integer

    ''' <summary>
    ''' Gets the number of currently used licenses.
    ''' </summary>
    ReadOnly Property LicensesInUse As Integer

    ''' <summary>
    ''' Gets the most recent version of the license.
    ''' A null value indicates that other licenses of the same product can also enable other versions.
    ''' </summary>
    ReadOnly Property LicensedVersion As Version

    ''' <summary>
    ''' Gets date when the license expires.
    ''' </summary>
    ReadOnly Property ExpirationDate() As Nullable(Of DateTime)

#End Region

End Interface

''' <summary>
''' Represents the manager. 
''' </summary>
Public Interface ILicenseManager
    Inherits IDisposable
    Inherits INotifyPropertyChanged


#Region "Methods"

    ''' <summary>
    ''' Returns a list of products that the user owns.
    ''' </summary>
    ''' <returns>An array containing information about licensed products. The returned
    ''' array cannot contain duplicate entries for the same product.</returns>
    Function GetAvailableProducts() As IProductInfo()

    ''' <summary>
    ''' Gets a License of the specified product for the specified version.
    ''' If the same product is enabled twice by two licenses, the license with the highest version is returned.
    ''' If two licenses have the same version, one is returned regardless of their expiration date and regardless
    ''' of their LicenseType.
    ''' </summary>
    ''' <param name="productName">Product name. The function works only if the product was previously invoked using 
    ''' <see cref="GetAvailableProducts">GetAvailableProducts</see>.</param>
    ''' <param name="version">Version of the product.</param>
    ''' <param name="count">Indicates the number of licenses to use for this adapter. Usually 1.</param>
    ''' <returns>A License whose LicenseType can be any value of the enumeration.</returns>
    Function GetLicense(ByVal productName As String, ByVal version As Version, ByVal count As Integer) As ILicense

    ''' <summary>
    ''' Initializes the manager.
    ''' </summary>
    ''' <param name="licenseDirectoryName">
    ''' The directory in which license files are stored. By default, license files are stored 
    ''' using the IsolatedStorageFile mechanism.
    ''' </param>
    ''' <param name="activationServerUri">Network url that provides license information.</param>
    ''' <remarks>If the default directory is used, then the first version is used to install licenses. When another
    ''' version is used, that will be the default activation server.</remarks>
    Sub Initialize(ByVal licenseDirectoryName As String, ByVal activationServerUri As Uri)

#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the web address of the license server.
    ''' </summary>
    ReadOnly Property ActivationServerUri() As Uri

    ''' <summary>
    ''' Gets the name of the directory that contains license files.
    ''' </summary>
    ReadOnly Property LicenseDirectoryName() As String

    ''' <summary>
    ''' Gets the machine ID, which depends on the IDs of the components of the machine, like CPU, motherboard, 
    ''' graphic card, etc. 
    ''' </summary>
    ReadOnly Property HostId() As String

#End Region

End Interface


''' <summary>
''' Represents the various license type.
''' </summary>
Public Enum LicenseType
    ''' <summary>
    ''' No license exists. This type of license is assigned to components that do not
    ''' desire to be managed.
    ''' </summary>
    None = 0

    ''' <summary>
    ''' An invalid license type that denotes a missing, invalid or expired license. No operations on an invalid license
    ''' are performed and all calls fail silently. Reissuing or renewing a license automatically converts an invalid 
    ''' license to its appropriate type.
    ''' </summary>
    Invalid = 1

    ''' <summary>
    ''' A <c>NodeLocked</c> license is associated with a given machine and it never expires.
    ''' It can be upgraded if it is owned by the user and never downgraded.
    ''' Almost all operations do nothing on a NodeLocked license.
    ''' </summary>
    NodeLocked = 2

    ''' <summary>
    ''' A Floating license is assigned for a given period of time and must be renewed periodically. Its
    ''' validity can be any value from one month to one year. This license requires AccessKeys to be checked out.
    ''' </summary>
    Floating = 3

    ''' <summary>
    ''' A Roaming license is effectively a "serialized" Floating License, which is downloaded from the
    ''' Server and stored on the user disk. It does not require an Internet connection to operate.
    ''' </summary>
    Roaming = 4

    ''' <summary>
    ''' A license read from a local license file, without a license server.
    ''' </summary>
    Local = 5

    ''' <summary>
    ''' A license checked out from a license server on the network.
    ''' </summary>
    Network = 6

    ''' <summary>
    ''' A roamed license that can be returned to the license server.
    ''' </summary>
    Provider = 7

    ''' <summary>
    ''' No check-out has been attempted yet.
    ''' </summary>
    Not_Initialized = -1

End Enum
