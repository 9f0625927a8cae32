Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
<RepresentsAttribute(GetType(PropertiesModePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class PropertiesModeView2
	Inherits UserControl
	Implements IView
	Sub New()

		' This call is required by the designer.
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call.

	End Sub

	''' <summary>
	''' The nested ProfileUserInterfaceView inherits this DataContext, so it binds to the
	''' PropertiesModePresenter set here.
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
