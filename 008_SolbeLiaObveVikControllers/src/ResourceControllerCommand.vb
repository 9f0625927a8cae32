' Defines a shared routed command and a base ICommand that stores a controller, display data
' (header, tooltip, description, icon) and a CanExecute flag. WPF's CanExecute and Execute calls
' pass through private interface implementations to the overridable VerifyCanExecute and
' DoExecute, so subclasses change behaviour there. Each constructor calls AddHandlers and Dispose
' calls RemoveHandlers, which gives derived classes a paired subscribe and unsubscribe hook; the
' base versions only write a trace line. The collection class is an observable list that, when
' disposed, removes and disposes every command it holds.
Imports System.Windows.Input
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class ResourceControllerCommands
    ''' <summary>
    ''' One shared instance serves every user; a RoutedCommand has no logic of its own, so the work
    ''' is done by whichever CommandBinding handles it along the element tree.
    ''' </summary>
    Public Shared ReadOnly ExecuteCommand As New RoutedCommand
End Class

Public Class ResourceControllerCommand
    Implements ICommand
    Implements IDisposable

    ''' <summary>
    ''' In the shown code this is raised only through OnCanExecuteChanged, which the CanExecute
    ''' setter calls when the stored flag actually changes.
    ''' </summary>
    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    ''' <summary>
    ''' Defaults to False, so a new command reports that it cannot execute until CanExecute is set
    ''' to True, unless a subclass overrides VerifyCanExecute.
    ''' </summary>
    Private _canExecute As Boolean
    Private _controller As ResourceController
    Private _header As String
    Private _toolTip As String
    Private _parameter As Object
    Private _icon As Windows.UIElement
    Private _description As String

    ''' <summary>
    ''' This overload stores String.Empty as the description, so Description returns an empty string
    ''' rather than Nothing for commands built this way.
    ''' </summary>
    Protected Sub New(ByVal controller As ResourceController _
                      , ByVal header As String _
                      , ByVal tooltip As String _
                      , ByVal icon As Windows.UIElement)

        _controller = controller
        _header = header
        _toolTip = tooltip
        _description = String.Empty
        _icon = icon
        ' AddHandlers is overridable and is called from the base constructor, so a derived
        ' override runs before the derived constructor's own body and cannot rely on fields that
        ' body sets.
        AddHandlers()
    End Sub

    Protected Sub New(ByVal controller As ResourceController _
                       , ByVal header As String _
                       , ByVal tooltip As String _
                       , ByVal description As String _
                       , ByVal icon As Windows.UIElement)

        _controller = controller
        _header = header
        _toolTip = tooltip
        _description = description
        _icon = icon
        AddHandlers()
    End Sub

    ''' <summary>
    ''' Explicit ICommand.CanExecute, kept private so that the public name CanExecute can be the
    ''' settable Boolean property below.
    ''' </summary>
    Private Function CanExecuteICommand(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return VerifyCanExecute(parameter)
    End Function

    Private Sub ExecuteICommand(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        DoExecute(parameter)
    End Sub

    Public Property CanExecute() As Boolean
        Get
            Return _canExecute
        End Get
        Set(ByVal value As Boolean)
            ' The old and new values are compared before the assignment, so setting True twice
            ' raises CanExecuteChanged only once and bound controls are not re-queried needlessly.
            Dim changed As Boolean = False
            If _canExecute <> value Then changed = True
            _canExecute = value
            If changed Then OnCanExecuteChanged(EventArgs.Empty)
        End Set
    End Property

    Protected ReadOnly Property Controller() As ResourceController
        Get
            Return _controller
        End Get
    End Property

    Public Property Header() As String
        Get
            Return _header
        End Get
        Set(ByVal value As String)
            _header = value
        End Set
    End Property

    Public ReadOnly Property ToolTip() As String
        Get
            Return _toolTip
        End Get
    End Property

    Public ReadOnly Property Parameter() As Object
        Get
            Return _parameter
        End Get
    End Property

    Public ReadOnly Property Icon() As System.Windows.UIElement
        Get
            Return _icon
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    ''' <summary>
    ''' Subclasses override this to subscribe to controller events; it must be matched by
    ''' RemoveHandlers, which Dispose calls.
    ''' </summary>
    Protected Overridable Sub AddHandlers()
        Trace.WriteLine(String.Format("Adding event handlers to {0}", Me.GetType().Name))
    End Sub

    Protected Overridable Sub RemoveHandlers()
        Trace.WriteLine(String.Format("Removing event handlers from {0}", Me.GetType().Name))
    End Sub

    Protected Overridable Sub OnCanExecuteChanged(ByVal e As EventArgs)
        RaiseEvent CanExecuteChanged(Me, e)
    End Sub

    Protected Overridable Sub DoExecute(ByVal parameter As Object)
        Trace.WriteLine(String.Format("Executing command {0}", Me.GetType.Name))
    End Sub

    ''' <summary>
    ''' The base ignores the parameter and returns the stored flag, so only the CanExecute property
    ''' decides availability unless this is overridden.
    ''' </summary>
    Protected Overridable Function VerifyCanExecute(ByVal parameter As Object) As Boolean
        Return _canExecute
    End Function

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposedValue guard makes RemoveHandlers run at most once, however many times
        ' Dispose is called.
        If Not Me.disposedValue Then
            If disposing Then
                RemoveHandlers()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Dispose(True) has already done the cleanup, so the object is taken off the finalization
        ' queue.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class ResourceControllerCommandCollection
    Inherits ObjectModel.ObservableCollection(Of ResourceControllerCommand)
    Implements IDisposable

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' ToList takes a snapshot first, because removing items from the collection while
                ' enumerating it directly would throw InvalidOperationException. Each Remove
                ' raises CollectionChanged before that command is disposed.
                For Each c As ResourceControllerCommand In Me.ToList
                    Me.Remove(c)
                    c.Dispose()
                Next
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
