''' <summary>
''' Placeholder view for the print error state. The presenter is stored as DataContext and
''' nothing else in this class reads it.
''' </summary>
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.PrintModeErrorStatePresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class PrintModeErrorStateView2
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
