Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Threading

Namespace SolbeLia.Library.Application
''' <summary>
''' Base for switchable working modes. Each concrete type must carry a ModeAttribute, and its full
''' type name is its key.
''' </summary>
Public Class Mode
    Inherits ObservableBase(Of IFeed)
    Implements IApplicationMode

#Region "Constructors"

    Public Sub New(application As IApplication)
        _application = application
        ' First throws InvalidOperationException when the concrete type has no ModeAttribute.
        ' Passing False means an attribute declared only on a base class does not count.
        _modeAttribute = Me.GetType.GetCustomAttributes(GetType(ModeAttribute),
                                                        False).First
        _modeDescriptor = New ApplicationModeDescriptor(application, Me.GetType)
        ' Captures the dispatcher of the constructing thread. PropertyChanged is always raised on
        ' that thread.
        _dispatcher = Dispatcher.CurrentDispatcher()
    End Sub

#End Region
#Region "Properties"

    Private ReadOnly _dispatcher As Dispatcher
    ''' <summary>
    ''' Returns the dispatcher associated to the mode.
    ''' </summary>
    Public ReadOnly Property Dispatcher As Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property

    Private _isTerminated As Boolean

    ''' <summary>
    ''' Gets a boolean value indicating whether the
    ''' mode has been terminated or not.
    ''' </summary>
    Public ReadOnly Property IsTerminated As Boolean
        Get
            Return _isTerminated
        End Get
    End Property

    Private ReadOnly _modeDescriptor As IApplicationModeDescriptor

    ''' <summary>
    ''' Returns an instance of the described IApplicationDescriptor
    ''' </summary>
    Public ReadOnly Property Descriptor As IApplicationModeDescriptor
        Get
            Return _modeDescriptor
        End Get
    End Property

    Private ReadOnly _modeAttribute As ModeAttribute

    ''' <summary>
    ''' Returns the mode attribute defined for the current mode.
    ''' </summary>
    Public ReadOnly Property ModeAttribute As ModeAttribute Implements IApplicationMode.ModeAttribute
        Get
            Return _modeAttribute
        End Get
    End Property

    Private _presenter As IPresenter

    ''' <summary>
    ''' Returns the presenter currently working on the mode.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IApplicationMode.Presenter
        Get
            Return _presenter
        End Get
        Protected Set(value As IPresenter)
            _presenter = value
            ' Notification goes through OnPropertyChanged, so from a non-dispatcher thread it
            ' arrives later.
            OnPropertyChanged(New PropertyChangedEventArgs("Presenter"))
        End Set
    End Property

    ''' <summary>
    ''' Closes the mode by returning to the home mode.
    ''' </summary>
    Public Overridable Sub Close() Implements IApplicationMode.Close
        ' Application must derive from ApplicationBase, or DirectCast throws InvalidCastException.
        DirectCast(Application, ApplicationBase).ActivateHomeMode()
    End Sub

    Public Overridable Sub OnPause() Implements IApplicationMode.OnPause
        Trace.WriteLine(String.Format("Mode {0} has been paused.", Me.GetType.Name), Me.GetType.Name)
    End Sub

    Public Overridable Sub OnResume() Implements IApplicationMode.OnResume
        Trace.WriteLine(String.Format("Mode {0} has been resumed.", Me.GetType.Name), Me.GetType.Name)
    End Sub

    Private ReadOnly _application As IApplication

    ''' <summary>
    ''' Returns the interface reference to the
    ''' application associated to the mode.
    ''' </summary>
    Public ReadOnly Property Application As IApplication Implements IApplicationMode.Application
        Get
            Return _application
        End Get
    End Property

    Public Overridable ReadOnly Property Args As Object() Implements IApplicationMode.Args
        Get
            ' Returns a fresh empty array, never Nothing.
            Return New Object() {}
        End Get
    End Property

    ''' <summary>
    ''' Returns a String value uniquely identifying the IApplicationMode.  
    ''' The String value is basically the mode FullName (namespace qualified).
    ''' </summary>
    Public ReadOnly Property Key As String Implements IApplicationMode.Key
        Get
            ' Example: class Survey in namespace A.B gives "A.B.Survey". Menu items compare keys
            ' to decide their checked state.
            Return Me.GetType.FullName
        End Get
    End Property

#End Region
#Region "Methods"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        ' On the dispatcher thread the event fires at once. From any other thread it is queued and
        ' fires after the caller returns (at Normal priority, the overload Mono's WindowsBase implements). The queued call
        ' passes this check, so it does not loop.
        If VerifyAccess() Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the current state and 
    ''' </summary>
    Public Overridable Sub RunTasks() Implements IApplicationMode.RunTasks
    End Sub

    Protected Function VerifyAccess() As Boolean
        Return _dispatcher.Thread Is Thread.CurrentThread
    End Function

    Protected Overridable Sub CreateResources()

    End Sub

    Protected Overridable Sub DisposeResources()

    End Sub

    Public Overridable Function ToXml() As XElement
        Return Nothing
    End Function

    Public Overridable Sub Activate() Implements IApplicationMode.Activate
        ' Resources are created before handlers are attached, so a handler never runs without
        ' them.
        CreateResources()
        AddHandlers()
    End Sub

    ''' <summary>
    ''' Parameters are ignored by default. Overrides that need them must read them here.
    ''' </summary>
    Public Overridable Sub Activate(parameters As Object()) Implements IApplicationMode.Activate

        ' Try calls to the generic activate mode
        Activate()

    End Sub

    ''' <summary>
    ''' Terminates the mode by executing code the beginning of the terminate
    ''' routine before calling the callback to the view model.
    ''' </summary>
    Public Overridable Sub BeginTerminate(callback As System.Action) Implements IApplicationMode.BeginTerminate
        ' Runs synchronously. The callback runs only after Terminate completes, and not at all if
        ' Terminate throws.
        Terminate()
        callback()
    End Sub

    Public Overridable Sub Terminate() Implements IApplicationMode.Terminate
        ' Reverse of Activate: handlers are detached before resources are disposed.
        RemoveHandlers()
        DisposeResources()
        ' Set only after cleanup has finished without an exception.
        _isTerminated = True
    End Sub

    Protected Overridable Overloads Sub AddHandlers()

    End Sub

    Protected Overridable Overloads Sub RemoveHandlers()

    End Sub

    ''' <summary>
    ''' The name of the current mode.
    ''' </summary>
    Public ReadOnly Property Name As String Implements IApplicationMode.Name
        Get
            Return _modeDescriptor.Name
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IApplicationMode.Description
        Get
            Return _modeDescriptor.Description
        End Get
    End Property

    Public ReadOnly Property IconResourceKey As String Implements IApplicationMode.IconResourceKey
        Get
            Return _modeDescriptor.IconResourceKey
        End Get
    End Property

    Public ReadOnly Property ToolTip As String Implements IApplicationMode.ToolTip
        Get
            Return _modeDescriptor.ToolTip
        End Get
    End Property

    Public ReadOnly Property ModeType As Type Implements IApplicationMode.ModeType
        Get
            Return Me.GetType()
        End Get
    End Property

    ''' <summary>
    ''' Creates a menu item presenter that will be populated with the
    ''' commands pertaining to this mode.
    ''' </summary>
    Public Overridable Function CreateCommandTabs() As IMenuItemPresenter Implements IApplicationMode.CreateCommandTabs
        Return New MenuItemPresenterBase(Application, "MainUserInterface.CommandTabs")
    End Function

    ''' <summary>
    ''' Gets the disposal status of the object.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IApplicationMode.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    Private _isDisposed As Boolean

    ''' <summary>
    ''' Dispose calls DisposeResources even after Terminate has done so. DisposeResources overrides
    ''' must tolerate a second call.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        ' Dispose of the presenter
        If Presenter IsNot Nothing Then
            ' Clearing it also raises a Presenter change notification.
            Presenter.Dispose()
            Presenter = Nothing
        End If

        ' Dispose of the resources
        DisposeResources()

        ' Set our disposed flag to True
        _isDisposed = True

    End Sub

    Public Overridable ReadOnly Property IsCanceled As Boolean  Implements IApplicationMode.IsCanceled
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsWorking As Boolean Implements IApplicationMode.IsWorking
        Get
            Return False
        End Get
    End Property

    Public Overridable Sub Cancel() Implements IApplicationMode.Cancel
    End Sub

    Public Overridable Function GetService(Of T As Class)() As T Implements IApplicationMode.GetService
        Return Nothing
    End Function

#End Region

End Class
End Namespace
