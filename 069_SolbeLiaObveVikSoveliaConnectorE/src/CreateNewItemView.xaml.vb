' WPF grid view for creating a new item. Its presenter lives in DataContext, and choosing a node
' in the type tree hands that node to the presenter as the selected item type.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Global.SolbeLia.Interfaces.Application.RepresentsAttribute(GetType(CreateNewItemPresenter))>
Partial Public Class CreateNewItemView
  Inherits Grid
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DirectCast(DataContext, IPresenter)
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

  Private Sub TypeTree_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
    ' Assumes every tree node is a TypeTreeItemPresenter; any other node type makes the cast
    ' throw.
    DirectCast(Presenter, CreateNewItemPresenter).SelectedItemType = DirectCast(e.NewValue, TypeTreeItemPresenter)
  End Sub
End Class
