' User control NoneModeView, tagged for IHomeModePresenter, that exposes its DataContext as the
' Presenter so its XAML binds to that presenter.
Imports SolbeLia.Interfaces.Application
Imports System.Windows

''' <summary>
''' Interaction logic for HomeModeView.xaml
''' </summary>
<Represents(GetType(IHomeModePresenter))>
Partial Public Class NoneModeView
    Inherits System.Windows.Controls.UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    'Gets/sets the presenter
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' An inherited DataContext is returned too, so before one is assigned, Presenter may
            ' yield a parent's presenter.
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
