' WPF user control that stores its presenter in DataContext, so its markup bindings read from that
' presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<Represents(GetType(SuppressableMessagePresenter))>
Public Class SuppressableMessageView
    Inherits UserControl
    Implements IView

#Region "Presenter Property (IView)"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' TryCast returns Nothing instead of throwing when DataContext holds something other
            ' than an IPresenter.
            Return TryCast(Me.DataContext, IPresenter)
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
