' Wraps a WPF Window as an IUserInterface for an ordinary, resizable top-level window that starts
' centred and topmost. The title is built from the application and document names, and geometry,
' visibility, topmost and window state pass through to the Window. Assigning Left or Top switches
' the window to manual placement. Width, Height, Top, Left and Visibility changes are relayed as
' PropertyChanged on the dispatcher thread. Activated and Deactivated follow WPF's own activation
' events, and closing raises Terminated.
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces.Application

Public Class WindowUserInterface : Inherits Window : Implements IUserInterface

#Region "IUserInterface"

#Region "Properties"

    Public Property ApplicationName As String Implements IUserInterface.ApplicationName
        Get
            Return _applicationName
        End Get
        Set(value As String)
            _applicationName = value
            ' The title is rebuilt from both names on every set, so an unset name leaves an empty
            ' part; for example, DocumentName "a.txt" alone gives " - a.txt".
            Me.Header = $"{_applicationName} - {_documentName}"
        End Set
    End Property
    Private _applicationName As String

    Public Property DocumentName As String Implements IUserInterface.DocumentName
        Get
            Return _documentName
        End Get
        Set(value As String)
            _documentName = value
            ' Uses the same format as the ApplicationName setter, so the two names can be assigned
            ' in either order.
            Me.Header = $"{_applicationName} - {_documentName}"
        End Set
    End Property
    Private _documentName As String

    Public Property Header As String Implements IUserInterface.Header
        Get
            ' Header writes the Title directly, so it overrides the composed name until either
            ' name changes again.
            Return Title
        End Get
        Set(value As String)
            Title = value
        End Set
    End Property

    Public Property IconResourceKey As String Implements IUserInterface.IconResourceKey
        Get
            Return _iconResourceKey
        End Get
        Set(value As String)
            _iconResourceKey = value
        End Set
    End Property
    Private _iconResourceKey As String

    Private Property IUserInterface_ToolTip As String Implements IUserInterface.ToolTip
        Get
            ' Returns Nothing when the ToolTip holds a non-string object such as a ToolTip
            ' control.
            Return TryCast(Me.ToolTip, String)
        End Get
        Set(value As String)
            Me.ToolTip = value
        End Set
    End Property

    Public Property View As IView Implements IUserInterface.View
        Set(value As IView)
            ' A view that is not a UIElement clears the content, and reading gives Nothing unless
            ' the content implements IView.
            Me.Content = TryCast(value, UIElement)
        End Set
        Get
            Return TryCast(Me.Content, IView)
        End Get
    End Property

    Public Property Visible As Boolean Implements IUserInterface.Visible
        Get
            ' Hidden, which Hide sets, and Collapsed both read as False.
            If (Me.Visibility = Visibility.Visible) Then Return True
            Return False
        End Get
        Set(value As Boolean)
            If (value = True) Then
                Me.Visibility = Visibility.Visible
            Else
                Me.Visibility = Visibility.Collapsed
            End If
        End Set
    End Property

#Disable Warning BC42301
    Public Shadows Property Height As Double Implements IUserInterface.Height
        Get
            Return MyBase.Height
        End Get
        Set(value As Double)
            MyBase.Height = value
        End Set
    End Property

    Public Shadows Property Left As Double Implements IUserInterface.Left
        Get
            Return MyBase.Left
        End Get
        Set(value As Double)
            MyBase.Left = value
            ' The constructor sets CenterScreen, which WPF would otherwise apply when the window
            ' is shown and so discard this position. Switching to Manual keeps it, and the switch
            ' is never reverted.
            Me.WindowStartupLocation = WindowStartupLocation.Manual
        End Set
    End Property

    Public Shadows Property Top As Double Implements IUserInterface.Top
        Get
            Return MyBase.Top
        End Get
        Set(value As Double)
            MyBase.Top = value
            ' Setting only Top is enough to switch to manual placement, for the same reason as
            ' Left.
            Me.WindowStartupLocation = WindowStartupLocation.Manual
        End Set
    End Property

    Private Property IUserInterface_Width As Double Implements IUserInterface.Width
        Get
            Return Me.Width
        End Get
        Set(value As Double)
            ' This passes through to Window.Width, so it is reported by the OnPropertyChanged
            ' override like the shadowed members.
            Me.Width = value
        End Set
    End Property
#Enable Warning BC42301

    Public ReadOnly Property CanBeClosed As Boolean Implements IUserInterface.CanBeClosed
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Events"

    Public Shadows Event Terminated As EventHandler Implements IUserInterface.Terminated
    Protected Overridable Sub OnTerminated(e As EventArgs)
        ' Off the UI thread it queues itself asynchronously on the dispatcher, so Terminated
        ' handlers always run on the window's thread.
        If Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            RaiseEvent Terminated(Me, e)
        Else
            Dispatcher.BeginInvoke(DirectCast(AddressOf OnTerminated, Action(Of EventArgs)), e)
        End If
    End Sub

    ''' <summary>
    ''' One event serves both interfaces, fed by the OnPropertyChanged override below.
    ''' </summary>
    Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements IUserInterface.PropertyChanged, INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' These are raised from the WPF Activated and Deactivated handlers at the end, so they fire on
    ''' every activation change, not just on show and close.
    ''' </summary>
    Private Event IUserInterface_Activated As EventHandler Implements IUserInterface.Activated
    Private Event IUserInterface_Deactivated As EventHandler Implements IUserInterface.Deactivated

    Protected Sub INotifyPropertyChanged_OnPropertyChanged(e As PropertyChangedEventArgs) Implements IUserInterface.OnPropertyChanged
        ' Uses the same marshalling as OnTerminated, because a property may be changed from any
        ' thread.
        If Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            Dispatcher.BeginInvoke(DirectCast(AddressOf INotifyPropertyChanged_OnPropertyChanged, Action(Of PropertyChangedEventArgs)), e)
        End If
    End Sub

#End Region

    Public Sub New()
        WindowStartupLocation = WindowStartupLocation.CenterScreen
        ' The window stays above other windows until TopMost is set to False through the
        ' interface.
        Topmost = True
    End Sub

    Public Shadows Sub Hide() Implements IUserInterface.Hide
        ' Window.Hide sets Visibility to Hidden, so Visible then reads False and a Visibility
        ' PropertyChanged is raised.
        MyBase.Hide()
    End Sub

    Private Sub WindowUserInterface_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Only Terminated is raised here; Deactivated comes solely from WPF's Deactivated event.
        OnTerminated(EventArgs.Empty)
    End Sub

    Public Sub Activate() Implements IUserInterface.Activate
        MyBase.Activate()
    End Sub

    Public Overridable Sub Initialize() Implements IUserInterface.Initialize

    End Sub

    Public Overridable Sub Terminate() Implements IUserInterface.Terminate
        Close()
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        Select Case e.Property.Name
            ' Only these five names are relayed, so changes to Title, Topmost or WindowState raise
            ' no PropertyChanged.
            Case "Width", "Height", "Top", "Left", "Visibility"
                INotifyPropertyChanged_OnPropertyChanged(New PropertyChangedEventArgs(e.Property.Name))
        End Select

    End Sub

    Private Sub IUserInterface_Close() Implements IUserInterface.Close
        Close()
    End Sub

    Private Sub IUserInterface_Close(ByVal dialogResult As Boolean) Implements IUserInterface.Close
        ' No modal flag is kept here, so this overload expects a window shown with modal True; WPF
        ' rejects DialogResult on a window that was not opened with ShowDialog.
        MyBase.DialogResult = dialogResult
        Close()
    End Sub

    Private Function IUserInterface_Show() As Nullable(Of Boolean) Implements IUserInterface.Show
        Return IUserInterface_Show(False)
    End Function

    Private Function IUserInterface_Show(ByVal modal As Boolean) As Nullable(Of Boolean) Implements IUserInterface.Show
        If modal = True Then
            ' ShowDialog blocks until the window closes and returns its DialogResult, while a
            ' non-modal show returns Nothing immediately.
            Return Me.ShowDialog
        Else
            MyBase.Show()
            Return Nothing
        End If
    End Function

#Disable Warning BC42301
    Public Property State As WindowState Implements IUserInterface.State
        Get
            Return MyBase.WindowState
        End Get
        Set(value As WindowState)
            MyBase.WindowState = value
        End Set
    End Property

    Private Property IUserInterface_TopMost As Boolean Implements IUserInterface.TopMost
        Get
            Return MyBase.Topmost
        End Get
        Set(value As Boolean)
            MyBase.Topmost = value
        End Set
    End Property
#Enable Warning BC42301

    Private Sub WindowUserInterface_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Relays WPF activation with this window as sender and empty arguments.
        RaiseEvent IUserInterface_Activated(Me, EventArgs.Empty)
    End Sub

    Private Sub WindowUserInterface_Deactivated(sender As Object, e As EventArgs) Handles Me.Deactivated
        RaiseEvent IUserInterface_Deactivated(Me, EventArgs.Empty)
    End Sub

#End Region

End Class
