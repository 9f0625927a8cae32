Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
<RepresentsAttribute(GetType(ProfileUserInterfacePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ProfileUserInterfaceView2
	Inherits UserControl
	Implements IView

	Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

	''' <summary>
	''' The XAML binds its ItemsControl to Controls, so the presenter set here must expose a
	''' Controls property.
	''' </summary>
	Public Property Presenter As IPresenter Implements IView.Presenter
		Get
			Return DataContext
		End Get
		Set(value As IPresenter)
			DataContext = value
		End Set
	End Property

End Class
