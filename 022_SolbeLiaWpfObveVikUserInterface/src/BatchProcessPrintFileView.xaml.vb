' WPF view whose presenter lives in DataContext, so the presenter is the source for every binding
' in its markup that does not name another source.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Wpf.ObveVik.Icons.Autono
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Markup
Imports SolbeLia.Library.Settings

<Represents(GetType(BatchProcessPrintFilePresenter))> _
   Public Class BatchProcessPrintFileView
       Implements IView

#Region "PresenterData Property (IView)"

       Public Property Presenter As IPresenter Implements IView.Presenter
           Get
			' An unset DataContext gives Nothing here, while a DataContext that is not an
			' IPresenter makes DirectCast throw.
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
