''' <summary>
''' Placeholder view for the browse-for-document state. The Presenter property is the
''' DataContext, so XAML bindings resolve against the presenter.
''' </summary>
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ObveVik.PrintModeBrowseForDocumentStatePresenter)),
SolbeLia.Interfaces.Application.Theme("Light"),
SolbeLia.Interfaces.Application.Theme("Dark")>
Public Class PrintModeBrowseForDocumentStateView2
	Implements SolbeLia.Interfaces.Application.IView

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

	''' <summary>
	''' Reading this throws if DataContext holds something that is not an IPresenter.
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
