' Code-behind for the copy mode view. The presenter is kept in DataContext, and selection changes
' in the document grid are copied into the presenter's SelectedDocuments collection.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopyMode
Imports System.Windows


''' <summary>
''' Interaction logic for CopyModeView.xaml for the Copy Mode user interface.
''' </summary>
<Represents(GetType(ICopyModePresenter))>
Public Class CopyModeView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub DocumentDetailGrid_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        ' Marked handled so that this routed event stops here and does not reach a containing
        ' grid's handler.
        e.Handled = True
    End Sub

    Private Sub DocumentGrid_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)

        ' Presenter must implement ICopyModePresenter, or this cast fails.
        Dim Selector As ICopyModePresenter = Presenter

        If e.RemovedItems IsNot Nothing Then
            ' Removals run before additions, so an item that appears in both lists stays selected.
            For Each RemovedItem As IDocumentPresenter In e.RemovedItems
                Selector.SelectedDocuments.Remove(RemovedItem)
            Next
        End If

        If e.AddedItems IsNot Nothing Then
            For Each AddedItem As IDocumentPresenter In e.AddedItems
                Selector.SelectedDocuments.Add(AddedItem)
            Next
        End If

    End Sub

End Class
