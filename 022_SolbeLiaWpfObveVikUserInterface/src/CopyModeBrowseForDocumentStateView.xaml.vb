' WPF view that holds its presenter in DataContext, so the presenter backs the bindings declared
' in its markup.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Wpf.ObveVik.Icons.Autono
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Markup

<Represents(GetType(CopyModeBrowseForDocumentStatePresenter))> _
   Public Class CopyModeBrowseForDocumentStateView
       Implements IView

#Region "PresenterData Property (IView)"

       Public Property Presenter As IPresenter Implements IView.Presenter
           Get
			' Nothing comes back when DataContext is unset, and a non-IPresenter DataContext makes
			' DirectCast throw.
			Return DirectCast(Me.DataContext, IPresenter)
           End Get
           Set(value As IPresenter)
			Me.DataContext = value
		End Set
       End Property

#End Region

       Public Sub New()
           InitializeComponent()
       End Sub

   End Class
