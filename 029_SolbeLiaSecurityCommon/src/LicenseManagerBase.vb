' Keeps one license object per product name, creates missing ones through the derived
' CreateLicense, and owns the dispatcher thread that license and manager events are marshaled to.
' The thread that constructs the manager becomes that thread, and VerifyAccess tells callers
' whether they are on it. Initialize stores the license directory and activation server and checks
' in every license that is currently valid. Dispose disposes every cached license and empties the
' cache.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Threading
Imports SolbeLia.Interfaces.Security

Public MustInherit Class LicenseManagerBase
    Implements ILicenseManager

    Private ReadOnly _dispatcher As Dispatcher

    Private ReadOnly _licenses As Dictionary(Of String, ILicense)
    Private _hostid As String
    Private _licenseDirectoryName As String
    Private _activationServerUri As Uri

    Public Sub New()
        _licenses = New Dictionary(Of String, ILicense)()
        ' Dispatcher.CurrentDispatcher binds to the constructing thread; Invoke calls from other
        ' threads wait until that thread's dispatcher processes them.
        _dispatcher = Dispatcher.CurrentDispatcher()
    End Sub

    Public ReadOnly Property Dispatcher As Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property

    Protected ReadOnly Property Licenses As Dictionary(Of String, ILicense)
        Get
            Return _licenses
        End Get
    End Property

    Public ReadOnly Property HostId As String Implements ILicenseManager.HostId
        Get
            ' Computed lazily on first read. The base UpdateHostId does nothing, so unless a
            ' derived class calls SetHostId the value stays Nothing and every read calls
            ' UpdateHostId again.
            If _hostid Is Nothing Then
                UpdateHostId()
            End If
            Return _hostid
        End Get
    End Property

    Protected Sub SetHostId(value As String)
        _hostid = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HostId)))
    End Sub

    Protected Friend Function VerifyAccess() As Boolean
        Return _dispatcher.Thread Is Thread.CurrentThread
    End Function

    Public Overridable Sub Initialize(licenseDirectoryName As String, activationServerUri As Uri) Implements ILicenseManager.Initialize
        _licenseDirectoryName = licenseDirectoryName
        _activationServerUri = activationServerUri

        ' Licenses checked out before this call are checked in and must be checked out again.
        For Each license In Me.Licenses.Values
            If license.IsValid Then license.Checkin()
        Next
    End Sub

    Public MustOverride Function GetAvailableProducts() As IProductInfo() Implements ILicenseManager.GetAvailableProducts
    Public Function GetLicense(productName As String, version As Version, count As Integer) As ILicense Implements ILicenseManager.GetLicense
        ' The cache is keyed by product name only. After GetLicense("A", 1.0, 1), a call to
        ' GetLicense("A", 2.0, 5) returns the first instance with its original version and count.
        ' Keys use the dictionary's default case-sensitive comparison.
        If _licenses.ContainsKey(productName) Then
            Return _licenses.Item(productName)
        Else
            Dim license As ILicense = CreateLicense(productName, version, count)
            ' A Nothing result is rejected before caching, so a later call tries CreateLicense
            ' again.
            If license Is Nothing Then Throw New InvalidOperationException("Failed to create a license instance!")


            _licenses.Add(productName, license)

            Return license
        End If
    End Function

    Public ReadOnly Property LicenseDirectoryName As String Implements ILicenseManager.LicenseDirectoryName
        Get
            Return _licenseDirectoryName
        End Get
    End Property

    Protected MustOverride Function CreateLicense(productName As String, version As Version, count As Integer) As ILicense

    Protected Overridable Sub UpdateHostId()

    End Sub

    Public ReadOnly Property ActivationServerUri As Uri Implements ILicenseManager.ActivationServerUri
        Get
            Return _activationServerUri
        End Get
    End Property


    Private Sub CheckInAllLicenses()
        ' ToArray takes a snapshot, so enumeration is not affected if disposing a license changes
        ' the dictionary. Clearing afterwards makes later GetLicense calls create new instances.
        For Each license In Licenses.Values.ToArray()
            license.Dispose()
        Next

        Licenses.Clear()
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                CheckInAllLicenses()
            End If

        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements ILicenseManager.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        If VerifyAccess() Then RaiseEvent PropertyChanged(Me, e) Else Dispatcher.Invoke(New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
    End Sub
End Class
