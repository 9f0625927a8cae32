' User control for ITableViewTabPresenter in which Presenter is a typed view of DataContext, so
' assigning a presenter makes it the tab's binding source.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for TableViewTabView.xaml
''' </summary>
<Represents(GetType(ITableViewTabPresenter))>
Public Partial Class TableViewTabView
    Inherits UserControl
    Implements IView

    'Constructor
    Public Sub New()
        InitializeComponent()
    End Sub

    'Gets/sets the presenter
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' The parameter type limits this path to IPresenter values, but DataContext set
            ' elsewhere can still hold other objects.
            DataContext = value
        End Set
    End Property
End Class
