''' <summary>
''' Shows the print-mode wait-for-input presenter and is marked for the Light and Dark themes.
''' </summary>
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.PrintModeWaitForInputStatePresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class PrintModeWaitForInputStateView2
	Implements SolbeLia.Interfaces.Application.IView

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

	End Sub

	''' <summary>
	''' Presenter and DataContext hold the same value, so setting either one changes what this
	''' view's bindings read.
	''' </summary>
	Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			Return DataContext
		End Get
		Set(value As Interfaces.Application.IPresenter)
			DataContext = value
		End Set
	End Property

End Class
