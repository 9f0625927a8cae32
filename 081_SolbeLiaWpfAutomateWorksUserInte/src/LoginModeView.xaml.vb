Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for LoginModeView.xaml
''' </summary>
<Represents(GetType(LoginModePresenter))>
Public Class LoginModeView
  Inherits UserControl
  Implements IView, INotifyPropertyChanged

  ''' <summary>
  ''' Returns the DataContext of the xaml view.
  ''' </summary>
  Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DirectCast(DataContext, IPresenter)
    End Get
    Set
      DataContext = Value
    End Set
  End Property

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

  End Sub


  Private Sub LoginButton_Click(sender As Object, e As RoutedEventArgs)

    With DirectCast(Presenter, LoginModePresenter)
      ' We will only bind to the password box, but the idea is to never have any member in the system that will hold the user input password in clear.
      ' The hashing step will be performed in the business logic where it belongs.
      .UserName = UserNameTextBox.Text
      ' SecurePassword returns a SecureString copy, so the password is never read here as a
      ' plain String.
      .Password = PasswordBox.SecurePassword

      .Mode.Login(.UserName, .Password)
    End With

  End Sub

  ''' <summary>
  ''' Refills the fields whenever a presenter is attached. A null DataContext is skipped, but a
  ''' DataContext of another type makes DirectCast throw.
  ''' </summary>
  Private Sub LoginModeView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

    Dim loginPresenter = DirectCast(Me.Presenter, LoginModePresenter)
    If loginPresenter IsNot Nothing Then
      UserNameTextBox.Text = loginPresenter.UserName
      PasswordBox.Password = Library.Encryption.FromSecureString(loginPresenter.Password)
    End If
  End Sub

  Public ReadOnly Property HasPassword As Boolean
    Get
      Return PasswordBox.Password.Length > 0
    End Get
  End Property

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' HasPassword reads PasswordBox directly and cannot be bound, so the change notice is raised
  ''' by hand on every edit.
  ''' </summary>
  Private Sub PasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs) Handles PasswordBox.PasswordChanged
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("HasPassword"))
  End Sub

  Private Sub Hyperlink_Click(sender As Object, e As RoutedEventArgs)
    Dim loginPresenter = DirectCast(Me.Presenter, LoginModePresenter)
    ' On .NET Framework, Process.Start uses the shell, so a URL opens in the default browser.
    System.Diagnostics.Process.Start(loginPresenter.WorkerApplication.ServerInfo.RegistrationPath)

    ' Stops the click from bubbling up to parent elements.
    e.Handled = True
  End Sub
End Class
