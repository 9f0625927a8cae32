' Hosts the editor for an EditorPresenter held as DataContext and gives its subtree an inheritable
' theme name. A right mouse press finds the presenter bound to the clicked element and asks the
' editor presenter for that presenter's commands. Those commands are then shown in a context menu
' built on the spot.
Imports SolbeLia.ProfileEditor
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Input


<Represents(GetType(EditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class GenericEditorView2
  Implements IView

  ''' <summary>
  ''' Adds this type as an owner of the theme name property, with Light as the default and marked
  ''' Inherits, so elements below read the same name unless they set their own.
  ''' </summary>
  Public Shared ReadOnly ThemeProperty As DependencyProperty = UserInterfaceTheme.ThemeNameProperty.AddOwner(GetType(GenericEditorView2), New FrameworkPropertyMetadata("Light", FrameworkPropertyMetadataOptions.Inherits))

  Sub New()
    MyBase.New

    InitializeComponent

  End Sub

#Region "IView Implementation"
  Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property
#End Region

#Region "Context Menu"

  Private Sub GenericEditorView_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseRightButtonDown

    ' OriginalSource is the innermost element hit by the press, so its DataContext identifies the
    ' nested presenter.
    Dim fe As FrameworkElement = TryCast(DirectCast(e.OriginalSource, UIElement), FrameworkElement)
    If fe IsNot Nothing Then


      ' find the presenter at the mouse position 
      Dim contextPresenter As IPresenter = TryCast(fe.DataContext, IPresenter)
      If contextPresenter IsNot Nothing Then
        Dim popupMenuPresenters As IEnumerable(Of ICommandPresenter)
        ' This view's EditorPresenter is asked for the menu of the presenter under the
        ' mouse.
        popupMenuPresenters = DirectCast(Presenter, EditorPresenter).GetContextMenuFor(contextPresenter)
        If popupMenuPresenters IsNot Nothing Then
          Dim documentOutlineContextMenu As ContextMenu = _
             New ContextMenu()
          For Each p As ICommandPresenter In popupMenuPresenters
            Dim item As MenuItem = New MenuItem()
            item.Header = p.Header
            item.ToolTip = p.ToolTip
            ' The command presenter itself becomes the item's command.
            item.Command = p
            documentOutlineContextMenu.Items.Add(item)
          Next
          documentOutlineContextMenu.IsOpen = True
          ' Handled is set only once a menu has opened, so a press with no menu keeps routing.
          e.Handled = True
        End If
      End If
    End If

  End Sub

#End Region

End Class
