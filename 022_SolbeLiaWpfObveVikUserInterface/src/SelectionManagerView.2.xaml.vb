' User control for ISelectionManagerPresenter whose Presenter is its DataContext, the default
' binding source for its XAML.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports System.Windows.Controls

''' <summary>
''' Represents the view
''' </summary>
<Represents(GetType(ISelectionManagerPresenter))>
Public Partial Class SelectionManagerView
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    'Gets or sets the presenters
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The cast fails with InvalidCastException if something other than an IPresenter was
            ' put in DataContext.
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
