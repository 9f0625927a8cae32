' Lists a run mode's executed commands in a grid, passes the selected commands to a property grid,
' and scrolls the grid to each command as the engine starts it. When the DataContext changes,
' handlers on the old presenter's mode and engine are detached and new ones attached. The current
' presenter is kept in a field so engine callbacks can reach it without reading the DataContext.
' If the mode later reports an engine change, the new engine's command event is hooked as well.
Imports System.Windows
Imports System.Windows.Controls
Imports QuaneniaSoftware.Windows.Controls.Grids
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports System.Windows.Threading
Imports SolbeLia.Interfaces.Cad
Imports System.ComponentModel

<Represents(GetType(RunModePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class RunModeView2
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' The property grid gets the commands of every selected row, but IsSelected is only changed
    ''' for rows added to or removed from the selection in this event, so ctrl-clicking a third row
    ''' flips just that row.
    ''' </summary>
    Private Sub DataGrid_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        PropertyGrid.DataObjects = CommandGrid.SelectedItems.Cast(Of Object).Select(Function(cp) CType(cp, ExecutedCommandPresenter).Command)
        For Each newObject In e.AddedItems
            CType(newObject, ExecutedCommandPresenter).IsSelected = True
        Next

        For Each oldObject In e.RemovedItems
            CType(oldObject, ExecutedCommandPresenter).IsSelected = False
        Next

    End Sub

    ''' <summary>
    ''' Presenter whose events are currently hooked; Nothing when the DataContext is not a
    ''' RunModePresenter.
    ''' </summary>
    Private subscribedPresenter As RunModePresenter

    Private Sub RunModeView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Unhook first so events from the previous presenter no longer reach this view.
        If subscribedPresenter IsNot Nothing Then
            RemoveHandler subscribedPresenter.Mode.PropertyChanged, AddressOf Mode_PropertyChanged
            If subscribedPresenter.Mode.Engine IsNot Nothing Then
                RemoveHandler subscribedPresenter.Mode.Engine.CommandExecuting, AddressOf Engine_CommandExecuting
            End If
            subscribedPresenter = Nothing
        End If
        ' TryCast means any other DataContext, or Nothing, leaves the view unsubscribed.
        Dim runModePresenter = TryCast(Presenter, RunModePresenter)
        If runModePresenter IsNot Nothing Then
            subscribedPresenter = runModePresenter
            AddHandler runModePresenter.Mode.PropertyChanged, AddressOf Mode_PropertyChanged
            ' A run already going on when the view comes back is followed again.
            If runModePresenter.Mode.Engine IsNot Nothing Then
                AddHandler runModePresenter.Mode.Engine.CommandExecuting, AddressOf Engine_CommandExecuting
            End If
        End If
    End Sub

    Private Sub Mode_PropertyChanged(s As Object, args As PropertyChangedEventArgs)
        If args.PropertyName = "Engine" AndAlso subscribedPresenter IsNot Nothing Then
            AddHandler subscribedPresenter.Mode.Engine.CommandExecuting, AddressOf Engine_CommandExecuting
        End If
    End Sub

    Private Sub Engine_CommandExecuting(s2 As Object, command As CommandEventArgs)
        ' The engine raises this on its own thread, where the view's DataContext can't be read.
        Dim setupModePresenter As ConfiguratorModePresenter = subscribedPresenter

        Dim commandPresenter As ExecutedCommandPresenter = setupModePresenter.GetCommandPresenter(command.Info)
        ' A command with no matching row scrolls nothing.
        If commandPresenter IsNot Nothing Then
            ' BeginInvoke queues the scroll on the UI thread, so the engine's thread does not wait
            ' for it.
            ThisControl.Dispatcher.BeginInvoke(
            Sub()
                CommandGrid.ScrollIntoView(commandPresenter)
            End Sub, DispatcherPriority.Normal)
        End If
    End Sub


End Class
