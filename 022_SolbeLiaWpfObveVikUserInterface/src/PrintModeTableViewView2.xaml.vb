' Shows the print-mode table-view presenter through DataContext and reapplies the theme to itself
' through ThemeHelper when it loads.
Imports System.Windows
Imports SolbeLia.ObveVik

<SolbeLia.Interfaces.Application.Represents(GetType(PrintModeTableViewPresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class PrintModeTableViewView2
	Implements SolbeLia.Interfaces.Application.IView

	''' <summary>
	''' As a Loaded handler, this runs again each time the control re-enters the visual tree, so the
	''' theme is reapplied on every load.
	''' </summary>
	Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
		ThemeHelper.ApplyThemeTo(Me)
	End Sub

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

	Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			Return DataContext
		End Get
		Set(value As Interfaces.Application.IPresenter)
			DataContext = value
		End Set
	End Property

End Class
