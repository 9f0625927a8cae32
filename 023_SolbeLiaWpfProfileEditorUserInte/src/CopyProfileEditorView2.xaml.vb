Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(CopyProfileEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class CopyProfileEditorView2
	Implements IView

	''' <summary>
	''' CType throws InvalidCastException if DataContext holds a non-IPresenter object; Nothing
	''' passes through unchanged.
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
