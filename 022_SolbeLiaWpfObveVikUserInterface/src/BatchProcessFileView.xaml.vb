' WPF view that keeps its presenter as its DataContext, so bindings in its markup resolve against
' that presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Wpf.ObveVik.Icons.Autono
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Markup
Imports SolbeLia.Library.Settings

<Represents(GetType(BatchProcessFilePresenter))> _
   Public Class BatchProcessFileView
       Implements IView

#Region "PresenterData Property (IView)"

       Public Property Presenter As IPresenter Implements IView.Presenter
           Get
			' Returns Nothing when no DataContext is set, but DirectCast throws
			' InvalidCastException if the DataContext holds an object that is not an IPresenter.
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
