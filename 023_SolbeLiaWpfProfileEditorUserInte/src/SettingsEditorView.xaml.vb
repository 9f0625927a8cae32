' Exposes the view's WPF DataContext as its presenter, so XAML bindings resolve against whatever
' presenter is assigned.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ModesEditorPresenter))>
Partial Class SettingsEditorView
	Implements IView

	Public Sub New()
		InitializeComponent()
	End Sub

	Public Property Presenter As IPresenter Implements IView.Presenter
		Get
			Return DataContext
		End Get
		Set(value As IPresenter)
			DataContext = value
		End Set
	End Property
End Class
