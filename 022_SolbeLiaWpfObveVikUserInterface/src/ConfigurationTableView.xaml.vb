Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<Representsattribute(GetType(ConfigurationTableViewPresenter))> _
Partial Public Class ConfigurationTableView
    Implements IView

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The presenter is kept as the DataContext. Reading it throws InvalidCastException when
    ''' DataContext holds a non-presenter.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
