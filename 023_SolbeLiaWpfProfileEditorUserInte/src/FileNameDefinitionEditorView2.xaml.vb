' Shows the file name definition editor with its presenter held as DataContext, and clears the
' list selection once focus leaves both the list and the definition area.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(FileNameDefinitionEditorPresenterBase))>
<Theme("Light")>
<Theme("Dark")>
Public Class FileNameDefinitionEditorView2
  Implements IView

  Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

  ''' <summary>
  ''' Both tests must fail before the selection is cleared: if the mouse is still over
  ''' DefinitionArea, or focus has moved to a child of the list, the selected item stays.
  ''' </summary>
  Private Sub DefinitionListView_LostFocus(sender As Object, e As RoutedEventArgs)

    ' Unselect all, if focus is not on view or its content. 
    If Not DefinitionArea.IsMouseOver AndAlso Not DefinitionListView.IsKeyboardFocusWithin Then
      DefinitionListView.SelectedItem = Nothing
    End If

  End Sub

End Class
