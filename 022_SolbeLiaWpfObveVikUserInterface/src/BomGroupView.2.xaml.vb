' User control for IBomGroupPresenter that stores the presenter in DataContext, which WPF passes
' down to child elements for binding.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports System.Windows.Controls

''' <summary>
''' Represents the view
''' </summary>
<Represents(GetType(IBomGroupPresenter))>
Public Partial Class BomGroupView
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    'Gets/sets the presenter
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' If DataContext is empty this returns Nothing; any other value that is not an
            ' IPresenter throws.
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
