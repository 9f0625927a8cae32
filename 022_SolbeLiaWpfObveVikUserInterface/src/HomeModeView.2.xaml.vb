' WPF user control registered as the view for the home mode presenter; its only logic is to keep
' that presenter as its DataContext.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IHomeModePresenter))>
Partial Public Class NoneModeView
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Returns Nothing while no presenter has been assigned.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
