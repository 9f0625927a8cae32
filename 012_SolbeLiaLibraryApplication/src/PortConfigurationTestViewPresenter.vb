' Holds the state a port-test view binds to: the host, the ports as comma-separated text, the list
' of result lines, and whether a test is running. The host and one port are seeded from the
' application settings. The TestConnectionCommand created here reads and writes these properties
' while it runs. Each setter raises PropertyChanged with the property's name, which is how the
' view learns of new values.
Imports System.Collections.ObjectModel
Imports SolbeLia.Interfaces.Application
Imports System.Net.Sockets

Namespace SolbeLia.Library.Application
Public Class PortConfigurationTestViewPresenter
    Inherits PresenterBase

    'declared variables
    Dim _app As IApplication
    Private _portConnectionTestResults As ObservableCollection(Of String)
    Private _host As String
    Private _ports As String
    Private _testConnectionCommand As TestConnectionCommand
    Private _isTestRunning As Boolean

    'constructor grabbing the Application Presenter
    Public Sub New(ByVal application As IApplication)
        MyBase.New(application)
        _app = application
        ' The command gets this presenter so it can replace the results collection and toggle
        ' IsTestRunning.
        _testConnectionCommand = New TestConnectionCommand(_app, Me)
        Me._testConnectionCommand.CanExecute = True

        'grabbing host name and port from the settings
        Me._host = _app.Settings.LicenseManagerHostName
        ' Ports is text so the user can enter several numbers, for example "80, 443"; the setting
        ' supplies only one to start with.
        Me._ports = CStr(_app.Settings.LicenseManagerPort)
    End Sub

    'Getter and setter of below
    Public Property PortConnectionTestResults() As ObservableCollection(Of String)
        Get
            ' Nothing until a test assigns a new collection. Lines added after that notify through
            ' the collection itself, not through this property.
            Return _portConnectionTestResults
        End Get
        Set(ByVal value As ObservableCollection(Of String))
            _portConnectionTestResults = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("PortConnectionTestResults"))
        End Set
    End Property
    Public Property Host() As String
        Get
            Return _host
        End Get
        Set(ByVal value As String)
            _host = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Host"))
        End Set
    End Property
    Public Property Ports() As String
        Get
            Return _ports
        End Get
        Set(ByVal value As String)
            _ports = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Ports"))
        End Set
    End Property
    Public ReadOnly Property TestConnectionCommand() As TestConnectionCommand
        Get
            Return _testConnectionCommand
        End Get
    End Property
    Public Property IsTestRunning() As Boolean
        Get
            Return _isTestRunning
        End Get
        Set(ByVal value As Boolean)
            _isTestRunning = value
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("IsTestRunning"))
        End Set
    End Property

End Class
End Namespace
