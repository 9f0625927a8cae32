' Shows the print-mode initial-state presenter and is marked for the Light and Dark themes. Its
' Presenter property reads and writes DataContext directly, so bindings in this view with no
' explicit source resolve against the presenter.
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.PrintModeInitialStatePresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class PrintModeInitialStateView2
	Implements SolbeLia.Interfaces.Application.IView

	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()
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
