Imports System.ComponentModel
Imports SolbeLia.Interfaces.Security

Public Interface IApplication 
    Inherits INotifyPropertyChanged, INotifyPropertyChanging, IServiceContainer, IDisposable

    ''' <summary>
    ''' Gets the name of the release notes file displayed in the about dialog.
    ''' This value can be localized.
    ''' </summary>
    ''' <value>
    ''' Name of the release notes file.
    ''' </value>
    ReadOnly Property ReleaseNotesFileName As String

    ''' <summary>
    ''' Gets the HTML file name to access online help.
    ''' </summary>
    ''' <value>
    ''' The HTML file name.
    ''' </value>
    ReadOnly Property HelpFileName As String

    ''' <summary>
    ''' Gets a reference to the interface used to access and manage licenses.
    ''' </summary>
    ''' <value>
    ''' Reference to the license manager interface.
    ''' </value>
    ReadOnly Property LicenseManager As ILicenseManager

    ''' <summary>
    ''' Gets the clas used to set the application's type and provide access to the main application
    ''' window UI.
    ''' </summary>
    ReadOnly Property Host As IApplicationHost

    ''' <summary>
    ''' Gets a reference to the currently activated application mode.
    ''' </summary>
    ''' <value>
    ''' The active mode.
    ''' </value>
    ReadOnly Property ActiveMode As IApplicationMode

    ''' <summary>
    ''' Gets a read-only list containing descriptors for available application modes.
    ''' </summary>
    ReadOnly Property AvailableModes As IEnumerable(Of IApplicationModeDescriptor)

    ''' <summary>
    ''' Gets the presenter that contains all commands for the application.
    ''' </summary>
    ''' <value>
    ''' The presenter.
    ''' </value>
    ReadOnly Property Presenter As IApplicationPresenter

    ''' <summary>
    ''' Gets the application's main UI.
    ''' </summary>
    ''' <value>
    ''' The interface.
    ''' </value>
    ReadOnly Property MainUserInterface As IUserInterface

    ''' <summary>
    ''' Gets a reference to the current license.
    ''' </summary>
    ''' <value>
    ''' The license.
    ''' </value>
    ReadOnly Property License As ILicense

    ''' <summary>
    ''' Gets a reference to the license for a specific application.
    ''' </summary>
    ''' <param name="licensedApplicationName">Name of the licensed application.</param>
    ''' <returns>
    ''' Reference to the license for the application or NULL (Nothing).
    ''' </returns>
    Function GetLicenseFor(ByVal licensedApplicationName As String) As ILicense

    ''' <summary>
    ''' Gets a reference to the activation context for the application's license.
    ''' </summary>
    ''' <value>
    ''' The activation context.
    ''' </value>
    ReadOnly Property ActivationContext As ActivationContext

    ''' <summary>
    ''' Creates a copy of the application's activation context.
    ''' </summary>
    ''' <param name="licensedApplicationName">Name of the licensed application.</param>
    ''' <returns>
    ''' Reference to the new activation context.
    ''' </returns>
    ''' <remarks>
    ''' This method generates a deep copy of the activation context. If the current application is running in
    ''' an add-in then the 'licensedApplicationName' parameter should be used to get the activation context 
    ''' for the stand-along application.
    ''' </remarks>
    Function CreateActivationContext(ByVal licensedApplicationName As String) As ActivationContext

    ''' <summary>
    ''' Gets a reference to the controller settings for the license activation dialog.
    ''' </summary>
    ''' <value>
    ''' The activation settings.
    ''' </value>
    ReadOnly Property ActivationSettings As ActivationControllerSettings

    ''' <summary>
    ''' Gets a reference to the application's settings.
    ''' </summary>
    ''' <value>
    ''' The settings.
    ''' </value>
    ReadOnly Property Settings As IApplicationSettings

    ''' <summary>
    ''' Activates the specified mode as a dialog.
    ''' </summary>
    ''' <param name="descriptor">Reference to the mode descriptor.</param>
    ''' <param name="parameters">Additional parameters the mode might require during its activation.</param>
    ''' <remarks>
    ''' The application is only set if a different mode is successfully activated.
    ''' </remarks>
    Sub ActivateModeAsDialog(descriptor As IApplicationModeDescriptor, parameters As Object())

    ''' <summary>
    ''' Activates the specified mode as a dialog.
    ''' </summary>
    ''' <param name="descriptor">Reference to the mode descriptor.</param>
    ''' <remarks>
    ''' The application is only set if a different mode is successfully activated.
    ''' </remarks>
    Sub ActivateModeAsDialog(descriptor As IApplicationModeDescriptor)

    ''' <summary>
    ''' Activates the specified mode.
    ''' </summary>
    ''' <param name="descriptor">Reference to the mode descriptor.</param>
    ''' <remarks>
    ''' The application is only set if a different mode is successfully activated.
    ''' </remarks>
    Sub ActivateMode(ByVal descriptor As IApplicationModeDescriptor)

    ''' <summary>
    ''' Activates the specified mode.
    ''' </summary>
    ''' <param name="descriptor">Reference to the mode descriptor.</param>
    ''' <param name="parameters">Additional parameters the mode might require during its activation.</param>
    ''' <remarks>
    ''' The application is only set if a different mode is successfully activated.
    ''' </remarks>
    Sub ActivateMode(ByVal descriptor As IApplicationModeDescriptor, parameters As Object())

    ''' <summary>
    ''' Determines if a mode can be activated.
    ''' </summary>
    ''' <param name="descriptor">Reference to the mode descriptor.</param>
    ''' <returns>
    ''' TRUE if the mode can be activated, FALSE otherwise.
    ''' </returns>
    Function CanActivateMode(ByVal descriptor As IApplicationModeDescriptor) As Boolean

    ''' <summary>
    ''' Called to initialize the application.
    ''' </summary>
    Sub InitializeApplication()

    ''' <summary>
    ''' Called to terminate the application.
    ''' </summary>
    ''' <remarks>
    ''' The application should implement this method to release any resources
    ''' held during the execution of the application.
    ''' </remarks>
    Sub TerminateApplication()

    ''' <summary>
    ''' Called to initialize services and presenters.
    ''' </summary>
    Sub InitializeServices()

    ''' <summary>
    ''' Called to terminate services and presenters.
    ''' </summary>
    ''' <remarks>
    ''' The application should also make sure that it releases
    ''' the license.
    ''' </remarks>
    Sub TerminateServices()

    ''' <summary>
    ''' Requests the application to refresh its license.
    ''' </summary>
    ''' <returns>
    ''' TRUE if a valid license is available for the current application and
    ''' its modes and FALSE otherwise.
    ''' </returns>
    Function RefreshLicense() As Boolean

    ''' <summary>
    ''' Determines if the view can be shown.
    ''' </summary>
    ''' <returns>
    ''' TRUE if it is possible to create and show a license activation dialog (e.g. when the current user
    ''' interface is NULL or activation context hasn't been set. FALSE otherwise.
    ''' </returns>
    Function CanShowActivationDialog() As Boolean

    ''' <summary>
    ''' Creates and initializes the application about dialog.
    ''' </summary>
    ''' <returns>
    ''' Reference to a UI interface containing the about dialog or NULL (Nothing) if the 
    ''' dialog could not be created.
    ''' </returns>
    Function CreateAboutDialog() As IUserInterface

    ''' <summary>
    ''' Method raised to request activating a license (see <see cref="ILicenseManager"/>).
    ''' </summary>
    ''' <param name="e">The event parameters.</param>
    Sub RequestActivatingLicense(e As RequestActivatingLicenseEventArgs)

    ''' <summary>
    ''' Shows the application help pages.
    ''' </summary>
    Sub ShowHelp()

    ''' <summary>
    ''' Shows the exception dialog.
    ''' </summary>
    ''' <param name="ex">The exception.</param>
    ''' <param name="includeInnerExceptions">
    ''' If TRUE, any inner exceptions will also be shown; otherwise FALSE.
    ''' </param>
    ''' <allow-null name="ex" />
    Sub ShowExceptionDialog(ex As Exception, includeInnerExceptions As Boolean)

    ''' <summary>
    ''' Determines if help can be shown.
    ''' </summary>
    ''' <returns>
    ''' TRUE if help can be shown, FALSE otherwise.
    ''' </returns>
    Function CanShowHelp() As Boolean

End Interface
