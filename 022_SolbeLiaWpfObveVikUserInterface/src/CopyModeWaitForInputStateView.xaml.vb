' WPF view that stores its presenter in DataContext for its markup bindings and also exposes that
' DataContext through a private property typed as CopyModeWaitForInputStatePresenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Wpf.ObveVik.Icons.Autono
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Markup

<Represents(GetType(CopyModeWaitForInputStatePresenter))> _
   Public Class CopyModeWaitForInputStateView
       Implements IView

#Region "PresenterData Property (IView)"

       Public Property Presenter As IPresenter Implements IView.Presenter
           Get
               ' DirectCast returns Nothing for an unset DataContext, but throws if DataContext
               ' holds an object that is not an IPresenter.
               Return DirectCast(Me.DataContext, IPresenter)
           End Get
           Set(value As IPresenter)
               Me.DataContext = value
           End Set
       End Property

       Private ReadOnly Property CopyModeWaitForInputStatePresenter As CopyModeWaitForInputStatePresenter
           Get
               ' Any other presenter type, or no presenter at all, yields Nothing here rather than
               ' an exception.
               Return TryCast(Me.Presenter, CopyModeWaitForInputStatePresenter)
           End Get
       End Property

#End Region

       Public Sub New()

           ' This call is required by the designer.
           InitializeComponent()

       End Sub

   End Class
