' Holds one activated key's state for data binding. Value and Status raise change notifications,
' while the file, date and port properties only store values and notify nothing. The collection
' type at the end gives an observable list of these keys.
Imports System.IO
Imports SolbeLia.Library

''' <summary>
''' Represents a key that has been activated.
''' </summary>
Public Class ActivationKeyPresenter
    Inherits PresenterBase

    ''' <summary>
    ''' Value starts as an empty string, so a new key fails the non-empty check that the release
    ''' command makes before releasing.
    ''' </summary>
    Private _value As String = String.Empty
    Private _status As String
    Private _licenseFile As FileInfo
    Private _settingsFile As FileInfo
    Private _lastActivatedDate As DateTime
    Private _isvPort As Integer
    Private _serverPort As String

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(value As String)
            ' VB string "<>" treats Nothing and "" as equal, so setting Nothing over an empty
            ' value raises no notification.
            If _value <> value Then
                _value = value
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Value"))
            End If
        End Set
    End Property

    Public Property Status As String
        Get
            Return _status
        End Get
        Set(value As String)
            ' Status starts as Nothing, so a first assignment of String.Empty counts as unchanged
            ' and raises no event.
            If _status <> value Then
                _status = value
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Status"))
            End If
        End Set
    End Property

    Public Property LicenseFile As FileInfo
        Get
            Return _licenseFile
        End Get
        Set(value As FileInfo)
            ' No change notification here, so a view already bound to LicenseFile will not refresh
            ' when it is replaced.
            _licenseFile = value
        End Set
    End Property

    Public Property SettingsFile As FileInfo
        Get
            Return _settingsFile
        End Get
        Set(value As FileInfo)
            _settingsFile = value
        End Set
    End Property

    Public Property LastActivatedDate As DateTime
        Get
            Return _lastActivatedDate
        End Get
        Set(value As DateTime)
            _lastActivatedDate = value
        End Set
    End Property

    Public Property ISVPort As Integer
        Get
            Return _isvPort
        End Get
        Set(value As Integer)
            _isvPort = value
        End Set
    End Property

    Public Property ServerPort As String
        Get
            Return _serverPort
        End Get
        Set(value As String)
            _serverPort = value
        End Set
    End Property

End Class

''' <summary>
''' Additions and removals raise collection-change events; edits inside an item rely on the item's
''' own notifications.
''' </summary>
Public Class ActivationKeyPresenterCollection
    Inherits ObjectModel.ObservableCollection(Of ActivationKeyPresenter)

End Class
