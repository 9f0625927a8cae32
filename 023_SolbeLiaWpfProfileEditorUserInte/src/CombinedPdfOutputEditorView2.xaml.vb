Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Wpf.Helpers

<Represents(GetType(CombinedPdfOutputEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class CombinedPdfOutputEditorView2
	Implements IView

	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
	Public Property Presenter As IPresenter Implements IView.Presenter
		Get
			Return CType(DataContext, IPresenter)
		End Get
		Set(value As IPresenter)
			' Assigning DataContext re-evaluates every binding in the view, and child elements
			' without their own DataContext inherit it.
			DataContext = value
		End Set
	End Property
End Class
