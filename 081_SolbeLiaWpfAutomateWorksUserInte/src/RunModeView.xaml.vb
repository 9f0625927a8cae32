' Shows the presenter's executed commands in CommandGrid and the Command objects of the selected
' rows in PropertyGrid. It also follows the presenter's Mode: when Mode raises PropertyChanged for
' "Engine", the view subscribes to that engine's CommandExecuting and scrolls the grid to the row
' of the command being run. attachedPresenter and modeChangedHandler record that subscription, so
' it can be removed when the DataContext changes.
Imports QuaneniaSoftware.Windows.Controls.Grids
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.AutomateWorks

''' <summary>
''' Interaction logic for RunModeView.xaml
''' </summary>
<RepresentsAttribute(GetType(RunModePresenter))> _
Partial Public Class RunModeView
    Implements IView

#Region " Constructor "

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#End Region

#Region " Properties "

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

#Region " Fields "

    ''' <summary>
    ''' RemoveHandler needs the same delegate instance that was added, so the lambda is stored
    ''' beside the presenter it was attached to.
    ''' </summary>
    Private attachedPresenter As RunModePresenter
    Private modeChangedHandler As System.ComponentModel.PropertyChangedEventHandler

#End Region

#Region " Methods "

    Private Sub DataGrid_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' PropertyGrid gets the Command of every selected row, not just the newly added ones, so a
        ' multiple selection shows all of them.
        Me.PropertyGrid.DataObjects = Me.CommandGrid.SelectedItems.Cast(Of Object)().Select(Function(cp) DirectCast(cp, ExecutedCommandPresenter).Command)
        ' IsSelected is copied onto each presenter from the change set of this event only.
        For Each cmd As ExecutedCommandPresenter In e.AddedItems
            cmd.IsSelected = True
        Next
        For Each cmd As ExecutedCommandPresenter In e.RemovedItems
            cmd.IsSelected = False
        Next
    End Sub

    Private Sub RunModeView_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Detaching first means a replaced presenter's Mode no longer drives this view.
        If attachedPresenter IsNot Nothing Then
            RemoveHandler attachedPresenter.Mode.PropertyChanged, modeChangedHandler
            attachedPresenter = Nothing
        End If
        ' TryCast leaves the view unsubscribed when the DataContext is not a RunModePresenter.
        Dim runPresenter As RunModePresenter = TryCast(Me.Presenter, RunModePresenter)
        If runPresenter IsNot Nothing Then
            modeChangedHandler =
                Sub(s As Object, args As System.ComponentModel.PropertyChangedEventArgs)
                    If args.PropertyName = "Engine" Then
                        ' The engine is read when the event fires, so the handler is added to
                        ' whichever engine is current at that moment.
                        Dim engine As CommandEngine = runPresenter.Mode.Engine
                        AddHandler engine.CommandExecuting,
                            Sub(s2 As Object, command As Interfaces.Cad.CommandEventArgs)
                                ' If no presenter is found, nothing is queued for the UI thread.
                                Dim commandPresenter = runPresenter.GetCommandPresenter(command.Info, 5)
                                If commandPresenter IsNot Nothing Then
                                    'Must marshal from background thread to UI thread.
                                    Me.Dispatcher.BeginInvoke(Sub()
                                                                  ' BeginInvoke only queues the scroll, so the thread
                                                                  ' raising CommandExecuting is not blocked waiting
                                                                  ' for the UI.
                                                                  Me.CommandGrid.ScrollIntoView(commandPresenter)
                                                              End Sub, Windows.Threading.DispatcherPriority.Normal)
                                End If
                            End Sub
                    End If
                End Sub
            AddHandler runPresenter.Mode.PropertyChanged, modeChangedHandler
            attachedPresenter = runPresenter
        End If
    End Sub

#End Region

End Class
