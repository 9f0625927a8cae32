' WPF user control registered for the concrete SelectProfilePagePresenter class, not an interface,
' and holding that presenter as its DataContext.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(SelectProfilePagePresenter))>
Partial Public Class SelectProfileView
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DirectCast throws if the DataContext holds a non-presenter object.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
