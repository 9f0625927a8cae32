''' <summary>
''' Placeholder view for the processing state. The presenter is kept only as DataContext for
''' bindings in the XAML.
''' </summary>
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.PrintModeProcessStatePresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class PrintModeProcessStateView2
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
