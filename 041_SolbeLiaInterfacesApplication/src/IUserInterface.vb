Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' Defines the contract between user interfaces and their corresponding views.
''' </summary>
Public Interface IUserInterface
    Inherits INotifyPropertyChanged

    ''' <summary>
    ''' Gets or sets a reference to the interface's view.
    ''' </summary>
    Property View() As IView

    ''' <summary>
    ''' Initializes the interface.
    ''' </summary>
    ''' <remarks>
    ''' If the interface implements the <c>IDisposable</c> interface, dispose
    ''' of the object if the <c>Terminate</c> method is called twice (this typically 
    ''' occurs when the application is shutting down).
    ''' </remarks>
    Sub Initialize()

    ''' <summary>
    ''' Per the Initialize remarks, a second call to Terminate disposes an implementation that
    ''' is IDisposable, which typically happens during application shutdown. The object must not
    ''' be used after that second call. Terminated fires either when the view closes after its
    ''' presenter has stopped, or when the view was never created or was already closed. A
    ''' listener therefore still hears about termination even if no view ever appeared.
    ''' Show(True) displays the interface modally, and its Nullable(Of Boolean) result carries
    ''' the value passed to Close(dialogResult). Close() gives no such value. Show() is the
    ''' modeless form. Width, Height, Left and Top hold the same geometry that
    ''' IApplicationSettings stores for the main window. CanBeClosed reports whether the view
    ''' can close. ApplicationName and DocumentName typically appear in the window caption, so
    ''' changing either can change the visible title.
    ''' </summary>
    Sub Terminate()

    ''' <summary>
    ''' Event raised when both (1) the view is closing and the presenter has
    ''' been stopped or (2) the view was not created or closed.
    ''' </summary>
    Event Terminated As EventHandler

    ''' <summary>
    ''' Activates the user interface and displays it in the foreground.
    ''' </summary>
    Sub Activate()

    ''' <summary>
    ''' Gets and sets the application name.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>This property is typically displayed in the window's caption</remarks>
    Property ApplicationName() As String

    ''' <summary>
    ''' Gets and sets the document name.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>This property is typically displayed in the window's caption</remarks>
    Property DocumentName() As String

    ''' <summary>
    ''' Gets or sets the header.
    ''' </summary>
    Property Header() As String

    ''' <summary>
    ''' Gets or set the tooltip.
    ''' </summary>
    Property ToolTip() As String

    ''' <summary>
    ''' Gets or sets the icon resource's key.
    ''' </summary>
    Property IconResourceKey() As String

    ''' <summary>
    ''' Gets or sets a value to determine if the interface is visible.
    ''' </summary>
    Property Visible() As Boolean

    ''' <summary>
    ''' Gets or sets the interface width.
    ''' </summary>
    Property Width() As Double

    ''' <summary>
    ''' Gets or sets the interface height.
    ''' </summary>
    Property Height() As Double

    ''' <summary>
    ''' Gets or sets the interface's left position.
    ''' </summary>
    Property Left() As Double

    ''' <summary>
    ''' Gets or sets the interface's top position.
    ''' </summary>
    Property Top() As Double

    ''' <summary>
    ''' Determines if the view  can close.
    ''' </summary>
    ReadOnly Property CanBeClosed() As Boolean

    ''' <summary>
    ''' Closes the view.
    ''' </summary>
    Sub Close()

    ''' <summary>
    ''' Closes a user interface view.
    ''' </summary>
    ''' <param name="dialogResult">
    ''' The value to be returned by the Nullable(Of Boolean) when the view
    ''' is displayed using Show(True)
    ''' </param>
    Sub Close(dialogResult As Boolean)

    ''' <summary>
    ''' Displays the user interface as a floating window.
    ''' </summary>
    ''' <param name="modal">
    ''' Specifies if the view should be displayed as a dialog (modal) or floating
    ''' window (modeless).
    ''' </param>
    ''' <returns></returns>
    Function Show(modal As Boolean) As Nullable(Of Boolean)

    ''' <summary>
    ''' Shows the user interface view as a modeless window.
    ''' </summary>
    ''' <returns></returns>
    Function Show() As Nullable(Of Boolean)

    ''' <summary>
    ''' Hides the user interface view.
    ''' </summary>
    Sub Hide()

    ''' <summary>
    ''' Gets and sets the window state.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property State() As WindowState

    ''' <summary>
    ''' Gets and sets a value to indicate whether the application window is always on top.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property TopMost() As Boolean

    ''' <summary>
    ''' Occurs when the user interface is activated.
    ''' </summary>
    Event Activated As EventHandler

    ''' <summary>
    ''' Occurs when the user interface is deactivated.
    ''' </summary>
    Event Deactivated As EventHandler

End Interface
