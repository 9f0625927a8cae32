' WPF view that stores its presenter in DataContext for its markup bindings and also exposes that
' DataContext through a private property typed as CopyModeInitialStatePresenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Wpf.ObveVik.Icons.Autono
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Markup

<Represents(GetType(CopyModeInitialStatePresenter))> _
   Public Class CopyModeInitialStateView
       Implements IView

#Region "PresenterData Property (IView)"

       Public Property Presenter As IPresenter Implements IView.Presenter
           Get
               ' DirectCast throws InvalidCastException when DataContext is a non-IPresenter
               ' object, and returns Nothing when it is unset.
               Return DirectCast(Me.DataContext, IPresenter)
           End Get
           Set(value As IPresenter)
               Me.DataContext = value
           End Set
       End Property

       Private ReadOnly Property CopyModeInitialStatePresenter As CopyModeInitialStatePresenter
           Get
               ' TryCast returns Nothing instead of throwing when a different presenter type is
               ' assigned, so callers must check for Nothing.
               Return TryCast(Me.Presenter, CopyModeInitialStatePresenter)
           End Get
       End Property

#End Region

       Public Sub New()

           ' This call is required by the designer.
           InitializeComponent()

       End Sub

   End Class
