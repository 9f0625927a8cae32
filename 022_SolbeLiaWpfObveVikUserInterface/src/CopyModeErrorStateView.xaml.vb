' WPF view that keeps its presenter in DataContext, the source its markup bindings read from.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Markup

<Represents(GetType(CopyModeErrorStatePresenter))> _
   Public Class CopyModeErrorStateView
       Implements IView

#Region "PresenterData Property (IView)"

       Public Property Presenter As IPresenter Implements IView.Presenter
           Get
	        ' DirectCast throws if DataContext holds a non-IPresenter object, and returns Nothing
	        ' when it is unset.
	        Return DirectCast(Me.DataContext, IPresenter)
           End Get
           Set(value As IPresenter)
	        Me.DataContext = value
        End Set
       End Property

#End Region
	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()
	End Sub

End Class
