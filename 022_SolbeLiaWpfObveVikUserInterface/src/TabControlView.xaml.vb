' WPF tab control shown for a TabControlPresenter; the presenter is stored only as DataContext, so
' XAML bindings resolve against it.
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(TabControlPresenter))>
Partial Public Class TabControlView : Inherits TabControl : Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            ' Child elements that inherit DataContext pick up the new presenter.
            DataContext = value
        End Set
    End Property
End Class
