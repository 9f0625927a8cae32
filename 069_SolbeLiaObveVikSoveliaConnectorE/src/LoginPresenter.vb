
''' <summary>
''' Asks for the Sovelia user and password, filled in from the saved settings.
''' </summary>
Public Class LoginPresenter
    Inherits SoveliaConnectorModePresenter

    Private _username As String
    Private _password As String
    Private ReadOnly _loginCommand As Library.SimpleCommand

    Public Sub New(mode As SoveliaConnectorMode)
        MyBase.New(mode)
        _username = mode.Connector.Username
        _password = mode.Connector.Password
        _loginCommand = New Library.SimpleCommand(ServiceContainer, Sub() mode.Execute(AddressOf LogIn)) With {.CanExecute = True}
    End Sub

    Public Property Username As String
        Get
            Return _username
        End Get
        Set(value As String)
            _username = value
            OnPropertyChanged("Username")
        End Set
    End Property

    ''' <summary>
    ''' Set by the view from its PasswordBox.
    ''' </summary>
    Public Property Password As String
        Get
            Return _password
        End Get
        Set(value As String)
            _password = value
        End Set
    End Property

    Public ReadOnly Property LoginCommand As Library.SimpleCommand
        Get
            Return _loginCommand
        End Get
    End Property

    Private Sub LogIn()
        If Not Mode.LogIn(_username, _password) Then
            Message = "Login to Sovelia failed."
        End If
    End Sub

End Class
