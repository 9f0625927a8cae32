' Keeps the ParameterTreeView selection and the IParametersPresenter's SelectedItem in step both
' ways: a tree click writes the node's item to the presenter, and a SelectedItem notification
' makes the view find and select the matching node. Replacing Presenter moves the PropertyChanged
' handler from the old presenter to the new one.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.Parameters
Imports IPresenter = SolbeLia.Interfaces.Application.IPresenter

<Represents(GetType(IParametersPresenter))>
Public Class ParametersView
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set
      ' Reassigning the same presenter is skipped, so the handler is not added twice; old and new
      ' values must implement IParametersPresenter or be Nothing, or DirectCast throws.
      If DataContext IsNot Value Then
        Dim parametersPresenter = DirectCast(DataContext, IParametersPresenter)
        If DataContext IsNot Nothing Then RemoveHandler parametersPresenter.PropertyChanged, AddressOf PresenterPropertyChangedHandler
        DataContext = Value
        parametersPresenter = DirectCast(DataContext, IParametersPresenter)
        If DataContext IsNot Nothing Then AddHandler parametersPresenter.PropertyChanged, AddressOf PresenterPropertyChangedHandler
      End If
    End Set
  End Property
  Private Sub TreeView_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
    If Presenter Is Nothing Then Return
    Dim tree = DirectCast(sender, TreeView)
    DirectCast(Presenter, IParametersPresenter).SelectedItem = DirectCast(tree.SelectedItem, Interfaces.Application.IPresenter)
  End Sub
  Private Sub PresenterPropertyChangedHandler(sender As Object, e As PropertyChangedEventArgs)
    If e.PropertyName = "SelectedItem" Then
      If DataContext Is Nothing Then Return
      Dim parametersPresenter = DirectCast(DataContext, IParametersPresenter)
      ' When the notification follows a tree click, the node is already selected, so no
      ' reselection happens.
      If ParameterTreeView.SelectedItem IsNot parametersPresenter.SelectedItem Then
        SetSelectedItem(ParameterTreeView, parametersPresenter.SelectedItem)
      End If
    End If
  End Sub
  ''' <summary>
  ''' ContainerFromItem only finds direct children, so each child container is searched in turn;
  ''' items without a generated container are not found and give False.
  ''' </summary>
  Private Function SetSelectedItem(parent As ItemsControl, item As Object) As Boolean
    If parent Is Nothing Then Return False
    Dim container As TreeViewItem = DirectCast(parent.ItemContainerGenerator.ContainerFromItem(item), TreeViewItem)
    If container IsNot Nothing Then
      container.Focus()
      container.IsSelected = True
      Return True
    Else
      For Each current In parent.Items
        Dim childControl As ItemsControl =
          DirectCast(parent.ItemContainerGenerator.ContainerFromItem(current), ItemsControl)
        If SetSelectedItem(childControl, item) Then Return True
      Next
    End If
    Return False
  End Function
End Class
