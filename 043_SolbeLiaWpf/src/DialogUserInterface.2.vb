' Wraps a WPF Window as an IUserInterface that works as a dialog: it is fixed-size, centred on
' screen and sized to its content. The title is built from the application and document names.
' Size, position, visibility, topmost and window state pass straight through to the Window.
' Dependency-property changes to Width, Height, Top, Left and Visibility are relayed as the
' interface's PropertyChanged event on the window's dispatcher thread. Showing raises Activated,
' and closing raises Terminated and then Deactivated. A modal show is remembered so that closing
' with a result sets DialogResult only after ShowDialog was used.
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces.Application

Public Class DialogUserInterface : Inherits Window : Implements IUserInterface

#Region "IUserInterface"

#Region "Properties"

    Public Property ApplicationName As String Implements IUserInterface.ApplicationName
        Get
            Return _applicationName
        End Get
        Set(value As String)
            _applicationName = value
            ' The title is rebuilt from both names on every set, so an unset name contributes
            ' nothing; for example, ApplicationName "Editor" with no DocumentName gives "Editor -
            ' ".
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
            ' Uses the same format as the ApplicationName setter, so the names can be set in
            ' either order and end as "App - Doc".
            Me.Header = $"{_applicationName} - {_documentName}"
        End Set
    End Property
    Private _documentName As String

    Public ReadOnly Property CanBeClosed As Boolean Implements IUserInterface.CanBeClosed
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Header is the Window Title itself, so assigning it replaces the composed name until either
    ''' name is set again.
    ''' </summary>
    Public Property Header As String Implements IUserInterface.Header
        Get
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
            ' The Window's ToolTip is typed Object, so this returns Nothing when it holds anything
            ' other than a string.
            Return TryCast(Me.ToolTip, String)
        End Get
        Set(value As String)
            Me.ToolTip = value
        End Set
    End Property

    Public Property View As IView Implements IUserInterface.View
        Set(value As IView)
            ' A view that is not a UIElement is cast to Nothing and clears the content; the getter
            ' likewise gives Nothing when the content does not implement IView.
            Me.Content = TryCast(value, UIElement)
        End Set
        Get
            Return TryCast(Me.Content, IView)
        End Get
    End Property

    Public Property Visible As Boolean Implements IUserInterface.Visible
        Get
            ' Only Visibility.Visible counts as visible, so both Hidden (which Window.Hide sets)
            ' and Collapsed read as False.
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
    ''' <summary>
    ''' Shadows lets these pass-throughs implement the interface under Window's own names; they
    ''' write the base dependency properties, so the OnPropertyChanged override still reports each
    ''' change.
    ''' </summary>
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
        End Set
    End Property

    Public Shadows Property Top As Double Implements IUserInterface.Top
        Get
            Return MyBase.Top
        End Get
        Set(value As Double)
            MyBase.Top = value
        End Set
    End Property

    Private Property IUserInterface_Width As Double Implements IUserInterface.Width
        Get
            Return Me.Width
        End Get
        Set(value As Double)
            Me.Width = value
        End Set
    End Property
#Enable Warning BC42301

#End Region

#Region "Events"

    Public Shadows Event Terminated As EventHandler Implements IUserInterface.Terminated
    ''' <summary>
    ''' When called off the UI thread it queues itself asynchronously on the dispatcher, so handlers
    ''' always run on the window's thread, possibly after the caller has returned.
    ''' </summary>
    Protected Overridable Sub OnTerminated(e As EventArgs)
        If Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            RaiseEvent Terminated(Me, e)
        Else
            Dispatcher.BeginInvoke(DirectCast(AddressOf OnTerminated, Action(Of EventArgs)), e)
        End If
    End Sub

    ''' <summary>
    ''' A single event serves both interfaces, so one subscription receives the relayed
    ''' dependency-property changes.
    ''' </summary>
    Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements IUserInterface.PropertyChanged, INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Activated is raised only by the Show method and Deactivated only on close, not on WPF focus
    ''' changes.
    ''' </summary>
    Private Event IUserInterface_Activated As EventHandler Implements IUserInterface.Activated
    Private Event IUserInterface_Deactivated As EventHandler Implements IUserInterface.Deactivated

    ''' <summary>
    ''' Uses the same marshalling as OnTerminated, because OnPropertyChanged can run on whichever
    ''' thread changed the property.
    ''' </summary>
    Protected Sub INotifyPropertyChanged_OnPropertyChanged(e As PropertyChangedEventArgs) Implements IUserInterface.OnPropertyChanged
        If Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            Dispatcher.BeginInvoke(DirectCast(AddressOf INotifyPropertyChanged_OnPropertyChanged, Action(Of PropertyChangedEventArgs)), e)
        End If

    End Sub

    Private Sub DialogUserInterface_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Terminated is raised or queued before Deactivated is raised synchronously, so an
        ' off-thread Terminated can reach handlers after Deactivated.
        OnTerminated(EventArgs.Empty)
        RaiseEvent IUserInterface_Deactivated(Me, EventArgs.Empty)
    End Sub

#End Region

    Public Sub New()
        ' SizeToContent makes the window fit the view, and NoResize stops the user from changing
        ' that size.
        WindowStartupLocation = WindowStartupLocation.CenterScreen
        SizeToContent = SizeToContent.WidthAndHeight
        ResizeMode = ResizeMode.NoResize
        Topmost = False
    End Sub

    ''' <summary>
    ''' Set on the first modal show and never cleared afterwards.
    ''' </summary>
    Private _shownModal As Boolean

    Private Function IUserInterface_Show(ByVal modal As Boolean) As Nullable(Of Boolean) Implements IUserInterface.Show
        RaiseEvent IUserInterface_Activated(Me, EventArgs.Empty)
        If modal = True Then
            _shownModal = True
            ' ShowDialog blocks until the window closes and returns its DialogResult, while a
            ' non-modal show returns Nothing at once.
            Return Me.ShowDialog
        Else
            MyBase.Show()
            Return Nothing
        End If
    End Function

    Private Function IUserInterface_Show() As Nullable(Of Boolean) Implements IUserInterface.Show
        Return IUserInterface_Show(False)
    End Function

    Private Sub IUserInterface_Hide() Implements IUserInterface.Hide
        MyBase.Hide()
    End Sub

    Public Sub Activate() Implements IUserInterface.Activate
        MyBase.Activate()
    End Sub

#Disable Warning BC42301
    Public Property State As WindowState Implements IUserInterface.State
        Get
            Return MyBase.WindowState
        End Get
        Set(value As WindowState)
            MyBase.WindowState = value
        End Set
    End Property
#Enable Warning BC42301

    Private Sub IUserInterface_Close() Implements IUserInterface.Close
        Close()
    End Sub

    Private Sub IUserInterface_Close(ByVal dialogResult As Boolean) Implements IUserInterface.Close
        ' WPF accepts a DialogResult only on a window opened with ShowDialog, so on a non-modal
        ' dialog the result is dropped and the window simply closes.
        If _shownModal Then MyBase.DialogResult = dialogResult
        Close()
    End Sub

    Public Overridable Sub Initialize() Implements IUserInterface.Initialize

    End Sub

    ''' <summary>
    ''' Closing raises Closed, which in turn raises Terminated and Deactivated.
    ''' </summary>
    Public Overridable Sub Terminate() Implements IUserInterface.Terminate
        Close()
    End Sub

#Disable Warning BC42301
    Private Property IUserInterface_TopMost As Boolean Implements IUserInterface.TopMost
        Get
            Return MyBase.Topmost
        End Get
        Set(value As Boolean)
            MyBase.Topmost = value
        End Set
    End Property
#Enable Warning BC42301

#End Region

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' Only these five names are relayed; for example, a Title change made through Header is
        ' not reported.
        Select Case e.Property.Name
            Case "Width", "Height", "Top", "Left", "Visibility"
                INotifyPropertyChanged_OnPropertyChanged(New PropertyChangedEventArgs(e.Property.Name))
        End Select

    End Sub
End Class
