' Code-behind for the properties table view, whose DataContext is the presenter. Clicking a text
' block opens one ErrorView bound to the active tab's error summaries. The view keeps at most one
' such window, clears the field when the window closes so a later click opens a new one, and
' closes the window when the control unloads.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for PropertiesTableViewView.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(PropertiesTableViewPresenter))>
Public Partial Class PropertiesTableViewView
	Inherits UserControl
	Implements Interfaces.Application.IView

	Public Sub New()
		' This call is required by the designer.
		Me.InitializeComponent()

	End Sub

	Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			' DirectCast throws if DataContext holds something other than an IPresenter.
			Return DirectCast(Me.DataContext, Interfaces.Application.IPresenter)
		End Get
		Set(value As Interfaces.Application.IPresenter)
			Me.DataContext = value
		End Set
	End Property

	Private WithEvents _errorView As ErrorView

	Private Sub TextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs)
		' A second click brings the open window forward instead of opening another one.
		If _errorView IsNot Nothing Then
			_errorView.Focus()
		Else
			_errorView = New ErrorView
			' Throws unless Presenter is a PropertiesTableViewPresenter whose active tab holds an
			' ItemGridPresenter.
			Dim itemGridPresenter = DirectCast(CType(Presenter, PropertiesTableViewPresenter).ActiveTab.ContentPresenter, ItemGridPresenter)
			_errorView.DataContext = itemGridPresenter.ErrorSummaries
			_errorView.Show()
		End If
	End Sub

	Private Sub _errorView_Closed(sender As Object, e As EventArgs) Handles _errorView.Closed
		Dim lv = _errorView
		_errorView = Nothing
		lv.DataContext = Nothing
	End Sub

	Private Sub PropertiesTableViewView_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
		If _errorView IsNot Nothing Then
			Dim lv = _errorView
			' Clearing the WithEvents field first detaches the Closed handler, so the Close call
			' below does not run that handler for this window.
			_errorView = Nothing
			lv.Close()
			lv.DataContext = Nothing
		End If
	End Sub

End Class
