' WPF view marked by the Represents attribute as representing ActivityEditor; it keeps its
' presenter in DataContext, so the presenter is what the view's bindings resolve against.
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ProfileEditor.ActivityEditor))> _
Public Class ActivityEditorView
	Implements Interfaces.Application.IView

	Public Property Presenter() As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			' Gives Nothing when DataContext is empty, and throws InvalidCastException if
			' DataContext holds an object that is not an IPresenter.
			Return DirectCast(DataContext, Interfaces.Application.IPresenter)
		End Get
		Set(ByVal Value As Interfaces.Application.IPresenter)
			DataContext = Value
		End Set
	End Property

End Class
