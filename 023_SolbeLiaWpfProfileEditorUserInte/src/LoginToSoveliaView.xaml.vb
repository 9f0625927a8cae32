Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(LoginToSoveliaPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class LoginToSoveliaView
	Implements IView

	Public Property Presenter As IPresenter Implements IView.Presenter
		Get
			Return CType(DataContext, IPresenter)
		End Get
		Set(value As IPresenter)
			DataContext = value
		End Set
	End Property

	''' <summary>
	''' PasswordBox.Password is not a dependency property and cannot be bound, so every change
	''' is copied to the presenter by hand.
	''' </summary>
	Private Sub Password_PasswordChanged( sender As Object, e As RoutedEventArgs)
		CType(Presenter, LoginToSoveliaPresenter).PassWord = PasswordBox.Password
	End Sub

	''' <summary>
	''' Pushes the presenter's stored password into the box whenever a new presenter arrives.
	''' </summary>
	Private Sub LoginToSoveliaView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
		Dim loginPresenter As LoginToSoveliaPresenter = CType(Me.Presenter, LoginToSoveliaPresenter)
		If loginPresenter IsNot Nothing Then
			PasswordBox.Password = loginPresenter.PassWord
		End If
	End Sub
End Class
