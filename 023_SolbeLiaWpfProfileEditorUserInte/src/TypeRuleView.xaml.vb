Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.ProfileEditor.SelectionTypeRulePresenter))> _
Partial Public Class TypeRuleView
	Implements Interfaces.Application.IView

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

	Public Property Presenter() As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
			' DirectCast throws if DataContext holds a non-presenter object, and may return a
			' parent's inherited context when none was set here.
			Return DirectCast(DataContext, Interfaces.Application.IPresenter)
		End Get
		Set(ByVal Value As Interfaces.Application.IPresenter)
			DataContext = Value
		End Set
	End Property

End Class
