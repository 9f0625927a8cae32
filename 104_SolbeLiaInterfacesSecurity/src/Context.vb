' Holds the data that describes a license activation. ActivationContext groups an activation key
' with objects for the license type, product, version, workstation and activation server.
' ProductInfo and ProductVersionInfo keep their values in fields and raise INotifyPropertyChanged
' events only when a value actually changes. The workstation, license-type and server classes use
' plain auto-properties with defaults. No class here creates its own nested objects, so a caller
' must fill each one before reading through it.
Imports System.ComponentModel

''' <summary>
''' All six properties start as Nothing and no constructor builds the nested objects, so reading
''' Product.Name throws NullReferenceException until Product is assigned.
''' </summary>
Public Class ActivationContext
    <Clonable()>
    Public Property ActivationKey As String

    <Clonable()>
    Public Property LicenseType As LicenseTypeInfo

    <Clonable()>
    Public Property Product As ProductInfo

    <Clonable()>
    Public Property Version As ProductVersionInfo

    <Clonable()>
    Public Property Workstation As WorksStationInfo

    <Clonable()>
    Public Property ActivationServer As ActivationServerInfo

End Class

Public Class ProductInfo
    Implements INotifyPropertyChanged

    Private _name As String = "Test Application"
    Private _abbreviation As String = "TAPP"

    <Clonable()>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            ' VB string = treats Nothing and an empty string as equal, so assigning Nothing over
            ' an empty name is skipped. The check keeps listeners from seeing changes that alter
            ' nothing.
            If _name = value Then Exit Property
            _name = value
            OnPropertyChanged("Name")
        End Set
    End Property

    <Clonable()>
    Public Property Abbreviation As String
        Get
            Return _abbreviation
        End Get
        Set(value As String)
            If _abbreviation = value Then Exit Property
            _abbreviation = value
            OnPropertyChanged("Abbreviation")
        End Set
    End Property

    Protected Sub OnPropertyChanged(propertyName As String)
        ' RaiseEvent with no subscribers does nothing, so the setters can call this freely.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class

Public Class ProductVersionInfo
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private _major As Integer = 1
    Private _minor As Integer = 0
    Private _build As Integer = 0
    Private _revision As Integer = 0

    <Clonable()>
    Public Property Major As Integer
        Get
            Return _major
        End Get
        Set(value As Integer)
            If _major = value Then Exit Property
            _major = value
            OnPropertyChanged("Major")
            ' AsString is computed from the four parts and has no setter, so each part's setter
            ' also announces it. Setting Minor from 0 to 2 fires Minor and then AsString, which
            ' becomes 1.2.0.0.
            OnPropertyChanged("AsString")
        End Set
    End Property

    <Clonable()>
    Public Property Minor As Integer
        Get
            Return _minor
        End Get
        Set(value As Integer)
            If _minor = value Then Exit Property
            _minor = value
            OnPropertyChanged("Minor")
            OnPropertyChanged("AsString")
        End Set
    End Property

    <Clonable()>
    Public Property Build As Integer
        Get
            Return _build
        End Get
        Set(value As Integer)
            If _build = value Then Exit Property
            _build = value
            OnPropertyChanged("Build")
            OnPropertyChanged("AsString")
        End Set
    End Property

    <Clonable()>
    Public Property Revision As Integer
        Get
            Return _revision
        End Get
        Set(value As Integer)
            If _revision = value Then Exit Property
            _revision = value
            OnPropertyChanged("Revision")
            OnPropertyChanged("AsString")
        End Set
    End Property

    ''' <summary>
    ''' This property is not Clonable-marked because its value is always derived from the four
    ''' parts.
    ''' </summary>
    Public ReadOnly Property AsString() As String
        Get
            Return String.Format("{0}.{1}.{2}.{3}",
                                    Major,
                                    Minor,
                                    Build,
                                    Revision)
        End Get
    End Property

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

End Class

Public Class WorksStationInfo

    <Clonable()>
    Public Property Name As String

    <Clonable()>
    Public Property HostId As String

    <Clonable()>
    Public Property LicenseDirectory As String

    ''' <summary>
    ''' Only this property has a default; the other three stay Nothing until set.
    ''' </summary>
    <Clonable()>
    Public Property LicenseFileName As String = "License.lic"
End Class

Public Class LicenseTypeInfo

    <Clonable()>
    Public Property Name() As String = "Single"

    ''' <summary>
    ''' ActivateForDays has no initializer and so starts at 0.
    ''' </summary>
    <Clonable()>
    Public Property ServerPort As Integer = 5053

    <Clonable()>
    Public Property ISVPort As Integer = 5054

    <Clonable()>
    Public Property ActivateForDays As Integer
End Class

#If LEGACY_ACTIVATION_SERVER_INFO Then
''' <summary>
''' Compiled only when the LEGACY_ACTIVATION_SERVER_INFO symbol is defined; every property is an
''' auto-property with a string default.
''' </summary>
Public Class ActivationServerInfo

    <Clonable()>
    Public Property BaseUrl() As String = "https://licenses.test.example/"

    <Clonable()>
    Public Property TokenUrl As String = "api/token-auth/"

    <Clonable()>
    Public Property ActivateUrl As String = "/api/licenses/activate/"

    <Clonable()>
    Public Property ReleaseUrl As String = "/api/licenses/release/"

    ''' <summary>
    ''' This path, LicenseDownloadUrl and AuthorizationHeader contain a {0} composite-format item.
    ''' </summary>
    <Clonable()>
    Public Property LicenseStatusUrl As String = "/api/licenses/files/{0}/status/"

    <Clonable()>
    Public Property LicenseDownloadUrl As String = "/licenses/download/{0}/"

    <Clonable()>
    Public Property AuthorizationHeader As String = "JWT {0}"

    <Clonable()>
    Public Property Username As String = "<username>"

    <Clonable()>
    Public Property Password As String = "<password>"

End Class
#End If
