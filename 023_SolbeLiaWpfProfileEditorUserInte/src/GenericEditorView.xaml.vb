' Shows an EditorPresenter, held as DataContext, and builds a context menu on right-click. The
' handler takes the element that was clicked and reads that element's own DataContext. If that is
' some IPresenter, the view's EditorPresenter is asked for commands that apply to it. Each command
' becomes a MenuItem whose header, tooltip and command come from it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.ContextMenu
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common.WPF
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Library.Common.User.WpfHelpers
Imports SolbeLia.Wpf.UserInterfaceFactory
Imports SolbeLia.Interfaces

<Interfaces.Application.Represents(GetType(EditorPresenter))>
Partial Public Class GenericEditorView
    Implements IView

    Public Property Presenter As Interfaces.Application.IPresenter Implements IView.Presenter

        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub GenericEditorView_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseRightButtonDown
        ' DirectCast requires the click source to be a UIElement. TryCast then gives Nothing for
        ' elements that are not FrameworkElements, and those clicks are skipped below.
        Dim fe As FrameworkElement = TryCast(DirectCast(e.OriginalSource, UIElement), FrameworkElement)

        If fe IsNot Nothing Then
            Dim objUnderCursor As Object = fe.DataContext
            Dim TypedPresenter As IPresenter = TryCast(objUnderCursor, IPresenter)
            If TypedPresenter IsNot Nothing Then
                ' The view's own EditorPresenter supplies the commands for the presenter
                ' under the cursor, whatever its type.
                Dim Commands As IEnumerable(Of ICommandPresenter) = CType(Me.Presenter, EditorPresenter).GetContextMenuFor(TypedPresenter)
                ' When no command list comes back, the event stays unhandled and no menu opens.
                If Commands IsNot Nothing Then
                    Dim fMenu As New ContextMenu

                    For Each MenuCommand In Commands
                        Dim MenuItem As New MenuItem
                        MenuItem.Header = MenuCommand.Header
                        MenuItem.ToolTip = MenuCommand.ToolTip
                        ' The command presenter itself is the item's command, so clicking the item
                        ' runs it.
                        MenuItem.Command = MenuCommand

                        fMenu.Items.Add(MenuItem)
                    Next

                    ' Opening the menu here and marking the event handled keeps outer handlers
                    ' from acting on the same click.
                    fMenu.IsOpen = True
                    e.Handled = True
                End If
            End If
        End If


    End Sub

End Class
