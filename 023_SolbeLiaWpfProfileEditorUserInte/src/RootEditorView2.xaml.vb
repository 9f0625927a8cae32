Option Strict On
Option Explicit On

Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(RootEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class RootEditorView2
	Implements IView

	''' <summary>
	''' The presenter is stored as the DataContext, so XAML bindings resolve against the same
	''' object this property returns.
	''' </summary>
	Public Property Presenter As IPresenter Implements IView.Presenter
		Get
			Return CType(DataContext, IPresenter)
		End Get
		Set(value As IPresenter)
			DataContext = value
		End Set
	End Property
End Class
