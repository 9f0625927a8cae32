' Wraps a WPF window as a fixed-size dialog that fills the IUserInterface role, mapping the
' interface's members onto the window's own title, content, visibility, position and state.
' Opening through the interface Show raises Activated before the window appears. When the window
' closes, the Closed handler raises Terminated and then Deactivated. Changes to position, size and
' visibility are passed on as PropertyChanged notifications. Both PropertyChanged and Terminated
' are moved onto the window's dispatcher thread when raised from another thread.
Imports System.ComponentModel
Imports System.Windows

Imports SolbeLia.Interfaces.Application

Public Class DialogUserInterface
    Inherits Window
    Implements IUserInterface

    ''' <summary>
    ''' Starts centered on screen, sized to its content, not resizable by the user and not kept
    ''' above other windows.
    ''' </summary>
    Public Sub New()
        Me.WindowStartupLocation = WindowStartupLocation.CenterScreen
        Me.SizeToContent = SizeToContent.WidthAndHeight
        Me.ResizeMode = ResizeMode.NoResize
        Me.Topmost = False
    End Sub

    Public Overloads Sub Activate() Implements IUserInterface.Activate
        MyBase.Activate()
    End Sub
    ''' <summary>
    ''' Empty hook for subclasses; nothing here calls it before showing.
    ''' </summary>
    Public Overridable Sub Initialize() Implements IUserInterface.Initialize

    End Sub
    Public Overridable Sub Terminate() Implements IUserInterface.Terminate
        Me.Close()
    End Sub
    Private Sub CloseOnIUser() Implements IUserInterface.Close
        Me.Close()
    End Sub
    ''' <summary>
    ''' DialogResult is set before Close so that a caller blocked in ShowDialog receives this value
    ''' as the Show result.
    ''' </summary>
    Private Sub Close1(result As Boolean) Implements IUserInterface.Close
        Me.DialogResult = result
        Me.Close()
    End Sub
    ''' <summary>
    ''' Only the five layout and visibility properties named below become INotifyPropertyChanged
    ''' notifications. The empty Width/Height case still raises one, because any matched case falls
    ''' through to the raise after the Select. Only Case Else leaves early.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        Select Case e.Property.Name
            Case "Width", "Height"
            Case "Top", "Left", "Visibility"
            Case Else
                Exit Sub
        End Select
        INotifyPropertyChanged_OnPropertyChanged(New PropertyChangedEventArgs(e.Property.Name))

    End Sub
#Region " IUserInterface "
    Private _applicationName As String
    Public Property ApplicationName As String Implements IUserInterface.ApplicationName
        Get
            Return _applicationName
        End Get
        Set(value As String)
            _applicationName = value
            ' The title is rebuilt from both parts on every change. Setting ApplicationName to
            ' "Editor" while DocumentName is still Nothing gives "Editor - ", and a later
            ' DocumentName set fills in the rest.
            Me.Header = String.Format("{0} - {1}", _applicationName, _documentName)
        End Set
    End Property

    Private _documentName As String
    Public Property DocumentName As String Implements IUserInterface.DocumentName
        Get
            Return _documentName
        End Get
        Set(value As String)
            _documentName = value
            Me.Header = String.Format("{0} - {1}", _applicationName, _documentName)
        End Set
    End Property

    ''' <summary>
    ''' Reports unconditionally that the dialog may be closed.
    ''' </summary>
    Public ReadOnly Property CanBeClosed As Boolean Implements IUserInterface.CanBeClosed
        Get
            Return True
        End Get
    End Property

    Public Property Header As String Implements IUserInterface.Header
        Get
            Return Me.Title
        End Get
        Set(value As String)
            Me.Title = value
        End Set
    End Property

    Private _iconResourceKey As String
    Public Property IconResourceKey As String Implements IUserInterface.IconResourceKey
        Get
            Return _iconResourceKey
        End Get
        Set(value As String)
            _iconResourceKey = value
        End Set
    End Property

    ''' <summary>
    ''' A tooltip set to anything other than a string reads back as Nothing here.
    ''' </summary>
    Private Property ToolTipAsString As String Implements IUserInterface.ToolTip
        Get
            Return TryCast(ToolTip, String)
        End Get
        Set(value As String)
            ToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' View and Content are one slot. An IView that is not a UIElement is stored as Nothing, and
    ''' content that is not an IView reads back as Nothing.
    ''' </summary>
    Public Property View As IView Implements IUserInterface.View
        Get
            Return TryCast(Me.Content, IView)
        End Get
        Set(value As IView)
            Me.Content = TryCast(value, UIElement)
        End Set
    End Property

    ''' <summary>
    ''' The getter counts both Hidden and Collapsed as not visible, while the setter maps False to
    ''' Collapsed.
    ''' </summary>
    Public Property Visible As Boolean Implements IUserInterface.Visible
        Get
            Return If(Me.Visibility = Visibility.Visible, True, False)
        End Get
        Set(value As Boolean)
            Me.Visibility = If(value = True, Visibility.Visible, Visibility.Collapsed)
        End Set
    End Property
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
    Private Property Width1 As Double Implements IUserInterface.Width
        Get
            Return Me.Width
        End Get
        Set(value As Double)
            Me.Width = value
        End Set
    End Property
    Public Event Terminated(sender As Object, e As EventArgs) Implements IUserInterface.Terminated

    ''' <summary>
    ''' Raises Terminated on the thread that owns the window.
    ''' </summary>
    Protected Overridable Sub OnTerminated(e As EventArgs)
        If Me.Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            RaiseEvent Terminated(Me, e)
        Else
            ' From another thread, the call is queued with BeginInvoke back into this same method,
            ' where the thread check then passes. The caller returns before any handler runs.
            Me.Dispatcher.BeginInvoke(New Action(Of EventArgs)(AddressOf OnTerminated), {e})
        End If
    End Sub
    Public Event PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private Event IUserInterface_Activated(sender As Object, e As EventArgs) Implements IUserInterface.Activated
    Private Event IUserInterface_Deactivated(sender As Object, e As EventArgs) Implements IUserInterface.Deactivated

    ''' <summary>
    ''' Uses the same dispatcher marshalling as OnTerminated, so PropertyChanged handlers run on the
    ''' window's own thread.
    ''' </summary>
    Protected Sub INotifyPropertyChanged_OnPropertyChanged(e As PropertyChangedEventArgs)
        If Me.Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            Me.Dispatcher.BeginInvoke(New Action(Of PropertyChangedEventArgs)(AddressOf INotifyPropertyChanged_OnPropertyChanged), {e})
        End If
    End Sub
    ''' <summary>
    ''' Closing by any route (Terminate, either Close overload, or the user) ends here, so
    ''' Terminated is always raised before Deactivated.
    ''' </summary>
    Private Sub DialogUserInterface_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        OnTerminated(EventArgs.Empty)
        RaiseEvent IUserInterface_Deactivated(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Activated is raised before showing because ShowDialog blocks until the dialog closes. A
    ''' modal show returns ShowDialog's result, and a modeless show returns Nothing.
    ''' </summary>
    Private Function IUserInterface_Show(modal As Boolean) As Boolean? Implements IUserInterface.Show
        RaiseEvent IUserInterface_Activated(Me, EventArgs.Empty)
        If modal = True Then
            Return ShowDialog()
        Else
            Show()
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' The parameterless overload always opens modeless and so always returns Nothing.
    ''' </summary>
    Private Function IUser_Show() As Boolean? Implements IUserInterface.Show
        Return IUserInterface_Show(False)
    End Function
    Private Shadows Sub Hide_IUser() Implements IUserInterface.Hide
        Hide()
    End Sub
    ''' <summary>
    ''' Passes straight through to the window's WindowState.
    ''' </summary>
    Public Property [State] As WindowState Implements IUserInterface.State
        Get
            Return WindowState
        End Get
        Set(value As WindowState)
            WindowState = value
        End Set
    End Property
    Private Property TopMost_IUser As Boolean Implements IUserInterface.TopMost
        Get
            Return Topmost
        End Get
        Set(value As Boolean)
            Topmost = value
        End Set
    End Property

#End Region
End Class
