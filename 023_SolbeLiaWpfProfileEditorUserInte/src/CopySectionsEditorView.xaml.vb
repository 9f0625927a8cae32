Option Strict On
Option Explicit On

Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for CopySectionsEditorView.xaml
''' </summary>
<Represents(GetType(CopySectionsEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class CopySectionsEditorView
	Implements IView

	''' <summary>
	''' EditorBrowsable Never only hides this member from IntelliSense; it stays public and
	''' reachable through IView.
	''' </summary>
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
	Public Property Presenter As IPresenter Implements IView.Presenter
		Get
			Return CType(DataContext, IPresenter)
		End Get
		Set(value As IPresenter)
			DataContext = value
		End Set
	End Property

End Class
