' Grid view for LoginPresenter that keeps the presenter in DataContext and relays PasswordBox text
' through event handlers instead of a binding.
Imports System.Windows.Controls
Imports System.Windows
Imports SolbeLia.Interfaces.Application

<Interfaces.Application.Represents(GetType(LoginPresenter))>
Public Class LoginView
    Inherits Grid
    Implements IView


    ''' <summary>
    ''' Set only by the Loaded handler; PasswordChanged depends on it already being assigned.
    ''' </summary>
    Private _passwordBox As PasswordBox

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Private Sub PasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs)
        ' Uses DirectCast, so a non-LoginPresenter DataContext throws here, unlike the TryCast
        ' used on load.
        DirectCast(Presenter, LoginPresenter).Password = _passwordBox.Password
    End Sub

    Private Sub PasswordBox_Loaded(sender As Object, e As RoutedEventArgs)
        _passwordBox = DirectCast(sender, PasswordBox)
        Dim l_lp = TryCast(Presenter, LoginPresenter)
        If l_lp IsNot Nothing Then
            ' Copies any password the presenter already holds back into a newly loaded box.
            _passwordBox.Password = l_lp.Password
        End If
    End Sub


End Class
