' Code-behind for the login view of a LoginModePresenter, moving credentials between the WPF input
' controls and the presenter held in DataContext. When the DataContext changes, the stored user
' name and password are copied into the controls. The login button copies them back and passes
' them to the presenter's mode to log in. Each password edit raises a change notification for
' HasPassword so that bindings can react.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(LoginModePresenter)), Theme("Light"), Theme("Dark")>
Public Class LoginModeView2
    Implements IView, INotifyPropertyChanged

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub LoginButton_Click(sender As Object, e As Windows.RoutedEventArgs)
        Dim modePresenter As LoginModePresenter = DirectCast(Me.Presenter, LoginModePresenter)

        ' The presenter is updated before Login so that it keeps the credentials that were
        ' actually submitted, and SecurePassword supplies the password as a SecureString.
        modePresenter.UserName = Me.UserNameTextBox.Text
        modePresenter.Password = Me.PasswordBox.SecurePassword

        modePresenter.Mode.Login(modePresenter.UserName, modePresenter.Password)
    End Sub

    Private Sub LoginModeView_DataContextChanged(sender As Object, e As Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        Dim modePresenter As LoginModePresenter = DirectCast(Me.Presenter, LoginModePresenter)
        If modePresenter IsNot Nothing Then
            Me.UserNameTextBox.Text = modePresenter.UserName
            ' PasswordBox.Password is not a dependency property and cannot be bound, so the stored
            ' SecureString is converted to plain text and assigned directly.
            Me.PasswordBox.Password = Library.Encryption.FromSecureString(modePresenter.Password)
        End If
    End Sub

    Public ReadOnly Property HasPassword As Boolean
        Get
            Return Me.PasswordBox.Password.Length > 0
        End Get
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub PasswordBox_PasswordChanged(sender As Object, e As Windows.RoutedEventArgs) Handles PasswordBox.PasswordChanged
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("HasPassword"))
    End Sub

    Private Sub Hyperlink_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Process.Start(DirectCast(Presenter, LoginModePresenter).WorkerApplication.ServerInfo.RegistrationPath)
        e.Handled = True
    End Sub

End Class
