Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
<RepresentsAttribute(GetType(CommandPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ProfileUiCommandView2
	Inherits UserControl
	Implements IView

	Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
	End Sub
	''' <summary>
	''' Stored as DataContext so the nested ProfileOriginalSectionView inherits this presenter
	''' unless it sets its own.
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
