' Holds the common state of one product license and turns changes to it into events on the license
' manager's dispatcher thread. Derived classes do the actual check-out, check-in, roaming and
' activation, and report results by setting LicenseType and calling SetLicensedVersion. Setting
' LicenseType raises LicenseTypeChanged, then IsValidChanged, then property notifications. Each
' event helper compares the current thread with the manager's dispatcher thread; on any other
' thread it re-invokes itself through Dispatcher.Invoke, so handlers run on the manager's thread.
' Checkout refuses a second check-out, and Dispose checks the license back in.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.Security

Public MustInherit Class LicenseBase
    Implements ILicense

    Private ReadOnly _productName As String
    Private ReadOnly _requestedVersion As Version
    Private _licensedVersion As Version
    Private ReadOnly _count As Integer
    ''' <summary>
    ''' Must not be Nothing, because every event helper calls VerifyAccess and Dispatcher on it.
    ''' </summary>
    Private ReadOnly _licenseManager As LicenseManagerBase
    ''' <summary>
    ''' Starts as Not_Initialized, which IsValid treats as invalid, until a derived class sets
    ''' another type.
    ''' </summary>
    Private _licenseType As LicenseType = LicenseType.Not_Initialized

    Public Event InvalidLicenseWarning As EventHandler(Of InvalidLicenseWarningEventArgs) Implements ILicense.InvalidLicenseWarning
    Public Event IsValidChanged As EventHandler Implements ILicense.IsValidChanged
    Public Event LicenseTypeChanged As EventHandler(Of LicenseTypeChangedEventArgs) Implements ILicense.LicenseTypeChanged
    Public Event RequestActivating As EventHandler(Of RequestActivatingLicenseEventArgs) Implements ILicense.RequestActivating

    Protected Sub New(licManager As LicenseManagerBase, productName As String, requestedVersion As Version, count As Integer)
        _licenseManager = licManager
        _productName = productName
        _requestedVersion = requestedVersion
        _count = count
    End Sub

    ''' <summary>
    ''' Leaves the requested version as Nothing and Count as 0.
    ''' </summary>
    Protected Sub New(licManager As LicenseManagerBase, productName As String)
        _licenseManager = licManager
        _productName = productName
        _count = 0
    End Sub

    Public ReadOnly Property ProductName As String Implements ILicense.ProductName
        Get
            Return _productName
        End Get
    End Property

    Public ReadOnly Property RequestedVersion As Version Implements ILicense.RequestedVersion
        Get
            Return _requestedVersion
        End Get
    End Property

    Public ReadOnly Property LicensedVersion As Version Implements ILicense.LicensedVersion
        Get
            Return _licensedVersion
        End Get
    End Property

    ''' <summary>
    ''' Does not compare with the old value, so setting the same version again still raises
    ''' PropertyChanged.
    ''' </summary>
    Protected Sub SetLicensedVersion(version As Version)
        _licensedVersion = version
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(LicensedVersion)))
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _count
        End Get
    End Property


    Public ReadOnly Property LicenseManager As LicenseManagerBase
        Get
            Return _licenseManager
        End Get
    End Property

    Private ReadOnly Property IManagerImplementationInfo_Manager As ILicenseManager Implements ILicense.Manager
        Get
            Return _licenseManager
        End Get
    End Property

    ''' <summary>
    ''' Not_Initialized, None and Invalid count as invalid; Invalid is what a failed check-out or
    ''' heartbeat sets, a missing, invalid or expired license. Any other license type, including
    ''' one added later, makes the license valid.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean Implements ILicense.IsValid
        Get
            Select Case LicenseType
                Case LicenseType.Not_Initialized, LicenseType.None, LicenseType.Invalid
                    Return False
                Case Else
                    Return True
            End Select
        End Get
    End Property

    Public Property LicenseType As LicenseType
        Get
            Return _licenseType
        End Get
        Protected Set(value As LicenseType)
            ' Assigning the current type again raises nothing. On a real change all three
            ' notifications fire: Invalid to None still raises IsValidChanged although IsValid
            ' stays False, while Not_Initialized to a valid type turns IsValid from False to True.
            If _licenseType <> value Then
                Dim oldValue = _licenseType
                _licenseType = value
                OnLicenseTypeChanged(New LicenseTypeChangedEventArgs(oldValue, _licenseType))
                OnIsValidChanged(EventArgs.Empty)
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ExpirationDate)))
            End If
        End Set
    End Property


    Private ReadOnly Property IManagerImplementationInfo_LicenseType As LicenseType Implements ILicense.LicenseType
        Get
            Return _licenseType
        End Get
    End Property

    Protected Overridable Sub OnInvalidLicenseWarning(e As InvalidLicenseWarningEventArgs)
        ' Dispatcher.Invoke is synchronous: a caller on another thread blocks until the manager's
        ' thread has run this method again, where VerifyAccess is now true and the event is
        ' raised.
        If _licenseManager.VerifyAccess() Then RaiseEvent InvalidLicenseWarning(Me, e) Else _licenseManager.Dispatcher.Invoke(New Action(Of InvalidLicenseWarningEventArgs)(AddressOf OnInvalidLicenseWarning), e)
    End Sub

    Protected Overridable Sub OnIsValidChanged(e As EventArgs)
        If _licenseManager.VerifyAccess() Then
            RaiseEvent IsValidChanged(Me, e)
            ' Raising PropertyChanged for IsValid here keeps bound properties in step with the
            ' event.
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsValid)))
        Else
            _licenseManager.Dispatcher.Invoke(New Action(Of EventArgs)(AddressOf OnIsValidChanged), e)
        End If
    End Sub

    Protected Overridable Sub OnLicenseTypeChanged(e As LicenseTypeChangedEventArgs)
        If _licenseManager.VerifyAccess() Then
            RaiseEvent LicenseTypeChanged(Me, e)
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(LicenseType)))
        Else
            _licenseManager.Dispatcher.Invoke(New Action(Of LicenseTypeChangedEventArgs)(AddressOf OnLicenseTypeChanged), e)
        End If
    End Sub

    Protected Sub OnRequestActivating(e As RequestActivatingLicenseEventArgs)
        If _licenseManager.VerifyAccess() Then RaiseEvent RequestActivating(Me, e) Else _licenseManager.Dispatcher.Invoke(New Action(Of RequestActivatingLicenseEventArgs)(AddressOf OnRequestActivating), e)
    End Sub

    Public MustOverride Sub Checkin() Implements ILicense.Checkin
    Public MustOverride Sub Refresh() Implements ILicense.Refresh

    ''' <summary>
    ''' Checkout always passes True.
    ''' </summary>
    Protected MustOverride Sub DoCheckout(tryRoamingByDefault As Boolean)
    Public Sub Checkout() Implements ILicense.Checkout
        ' A license whose type already counts as valid is refused; Not_Initialized, None and
        ' Invalid all allow a new attempt.
        If IsValid Then
            Throw New InvalidOperationException("The license is already checked out.")
        End If

        Try
            DoCheckout(True)
        Catch ex As RehostCountExceededException
            Checkin()
            Throw
        Catch ex As Exception
            ' Other exceptions propagate unchanged and without a Checkin.
            Throw
        End Try
    End Sub

    Public MustOverride Sub Roam(days As Integer) Implements ILicense.Roam
    Public MustOverride Sub ReturnRoaming(force As Boolean) Implements ILicense.ReturnRoaming

    Public MustOverride Sub Activate(activationKey As String) Implements ILicense.Activate
    Public MustOverride Sub Release() Implements ILicense.Release

    Public MustOverride ReadOnly Property ExpirationDate As Date? Implements ILicense.ExpirationDate

    Public ReadOnly Property IsPermanent As Boolean Implements ILicense.IsPermanent
        Get
            ' A missing expiration date means permanent: Nothing gives True and any date gives
            ' False.
            Return Not ExpirationDate.HasValue
        End Get
    End Property

    Public Overridable ReadOnly Property LicenseOptions As IDictionary(Of String, String) Implements ILicense.LicenseOptions
        Get
            ' The default builds a new empty dictionary on every read, so entries a caller adds to
            ' it are not kept.
            Return New Dictionary(Of String, String)()
        End Get
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean

    ''' <summary>
    ''' disposedValue makes repeated Dispose calls do nothing; only Dispose(True) checks the license
    ''' in.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Checkin()
            End If

        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        ' Same marshaling as the other helpers, so PropertyChanged handlers run on the manager's
        ' dispatcher thread.
        If _licenseManager.VerifyAccess() Then RaiseEvent PropertyChanged(Me, e) Else _licenseManager.Dispatcher.Invoke(New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
    End Sub
End Class
