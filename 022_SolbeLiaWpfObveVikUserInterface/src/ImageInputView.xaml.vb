Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.Helpers

<RepresentsAttribute(GetType(ImageInputPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ImageInputView2
	Inherits UserControl
	Implements IView

	Sub New()

		' This call is required by the designer.
		InitializeComponent()


		' Add any initialization after the InitializeComponent() call.
	End Sub

	''' <summary>
	''' The presenter is kept only as the DataContext, so XAML bindings and this property always see
	''' the same object.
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
