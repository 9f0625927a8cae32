' WPF user control registered as the view for the table view tab presenter, and holding that
' presenter as its DataContext.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(ITableViewTabPresenter))>
Partial Public Class TableViewTabView
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Yields Nothing until a presenter is set; any other DataContext object makes the cast
            ' throw.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
