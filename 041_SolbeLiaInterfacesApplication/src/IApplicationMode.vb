Imports System.ComponentModel

''' <summary>
''' A running mode is also its own descriptor, so it can be passed wherever an
''' IApplicationModeDescriptor is expected. It publishes IFeed items and supports Cancel through
''' ICancellable. IDisposable comes both directly and through ICancellable. There are two ways
''' to end a mode. BeginTerminate reports completion through its callback, while Terminate does
''' not. OnPause and OnResume bracket the time another mode runs.
''' </summary>
Public Interface IApplicationMode
    Inherits IServiceContainer, INotifyPropertyChanged, IApplicationModeDescriptor, IDisposable, IObservable(Of IFeed), ICancellable

    ''' <summary>
    ''' Gets a reference to Application.
    ''' </summary>
    ReadOnly Property Application As IApplication

    ''' <summary>
    ''' Called by the system to activate a mode.
    ''' </summary>
    Sub Activate()

    ''' <summary>
    ''' Called by the system to activate a mode.
    ''' </summary>
    ''' <param name="parameters">
    ''' Additional parameters to activate the mode.
    ''' </param>
    Sub Activate(parameters As Object())

    ''' <summary>
    ''' Gets the parameters the mode was activated with.
    ''' </summary>
    ReadOnly Property Args As Object()

    ''' <summary>
    ''' Gets a value that indicates whether the mode has been disposed.
    ''' </summary>
    ReadOnly Property IsDisposed As Boolean

    ''' <summary>
    ''' Called to initiate the mode's termination process.
    ''' </summary>
    ''' <param name="callback">
    ''' The code to call after the mode has been terminated.
    ''' </param>
    Sub BeginTerminate(callback As Action)


    ''' <summary>
    ''' Executes pending tasks.
    ''' </summary>
    Sub RunTasks()

    ''' <summary>
    ''' Called by the system to terminate mode.
    ''' </summary>
    Sub Terminate()

    ''' <summary>
    ''' Closes the mode.
    ''' </summary>
    Sub Close()

    ''' <summary>
    ''' Called by the system to pause the mode during the execution
    ''' of another mode. 
    ''' </summary>
    Sub OnPause()

    ''' <summary>
    ''' Called by the system to inform the application that it is resuming
    ''' from a pause event.
    ''' </summary>
    Sub OnResume()

    ''' <summary>
    ''' Creates the mode's command tabs.
    ''' </summary>
    ''' <returns>
    ''' A reference to a menu item presenter whose children are the command tabs.
    ''' </returns>
    Function CreateCommandTabs() As IMenuItemPresenter

    ''' <summary>
    ''' Gets a reference to the presenter containing the mode's view.
    ''' </summary>
    ReadOnly Property Presenter As IPresenter

End Interface
