''' <summary>
''' Host view for print mode. Its ContentPresenter shows whatever the presenter's CurrentState
''' property holds, so assigning Presenter changes the displayed state.
''' </summary>
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.PrintModePresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class PrintModeView2
	Implements SolbeLia.Interfaces.Application.IView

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
