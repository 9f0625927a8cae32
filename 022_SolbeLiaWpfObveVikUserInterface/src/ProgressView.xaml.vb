Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
<Theme("Light")>
<Theme("Dark")>
<RepresentsAttribute(GetType(ProgressPresenter))>
Partial Public Class ProgressView2
	Inherits UserControl
	Implements IView

	Sub New()

		' This call is required by the designer.
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call.
	End Sub
	''' <summary>
	''' The bar binds ProgressValue one way on a 0 to 100 scale, and ProgressBar clamps values
	''' outside it.
	''' </summary>
	Public Property Presenter As IPresenter Implements IView.Presenter
		Get
			Return DataContext
		End Get
		Set(value As IPresenter)
			DataContext = value
		End Set
	End Property
End Class
