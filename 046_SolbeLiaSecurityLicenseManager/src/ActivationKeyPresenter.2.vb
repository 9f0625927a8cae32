' Holds the display state of one activation key entry: its value, a status text, the license and
' settings files, the last activation date and two ports. Only Value and Status tell bound views
' when they change, through the base class's OnPropertyChanged. The remaining properties are plain
' stores, so a view bound to them won't refresh if they are set later. The collection type at the
' end lets a list of these entries report additions and removals to bound controls.
Imports SolbeLia.Library

Public Class ActivationKeyPresenter
    Inherits PresenterBase

    ''' <summary>
    ''' Starts as an empty string, so a newly made presenter's Value already holds text before
    ''' anything sets it.
    ''' </summary>
    Private _value As String = String.Empty
    ''' <summary>
    ''' Starts as Nothing; VB string comparison treats Nothing and "" as equal, so setting Status to
    ''' "" first raises no change event.
    ''' </summary>
    Private _status As String

    Private _licenseFile As IO.FileInfo
    Private _settingsFile As IO.FileInfo
    Private _lastActivatedDate As DateTime
    Private _isvPort As Integer
    Private _serverPort As String

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(value As String)
            ' Notifies only on a real change, so setting the same text again doesn't refresh bound
            ' views.
            If _value <> value Then
                _value = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
            End If
        End Set
    End Property

    Public Property Status() As String
        Get
            Return _status
        End Get
        Set(value As String)
            If _status <> value Then
                _status = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Status"))
            End If
        End Set
    End Property

    Public Property LicenseFile As System.IO.FileInfo
        Get
            Return _licenseFile
        End Get
        Set(value As System.IO.FileInfo)
            _licenseFile = value
        End Set
    End Property

    Public Property SettingsFile As System.IO.FileInfo
        Get
            Return _settingsFile
        End Get
        Set(value As System.IO.FileInfo)
            _settingsFile = value
        End Set
    End Property

    Public Property LastActivatedDate As Date
        Get
            Return _lastActivatedDate
        End Get
        Set(value As Date)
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
''' ObservableCollection raises CollectionChanged on each add, remove or replace, so bound lists
''' update without extra code.
''' </summary>
Public Class ActivationKeyPresenterCollection
    Inherits System.Collections.ObjectModel.ObservableCollection(Of ActivationKeyPresenter)
End Class
