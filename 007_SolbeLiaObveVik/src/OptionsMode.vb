' Backs the options view with editable settings. Most are plain Boolean or String properties that
' the view binds to, and a few are filled by commands. The constructor builds the update-checker,
' directory, file and diagnostics commands, then fills the theme list from the UserInterfaceTheme
' enum. When a browse command finishes, its Executed handler copies the chosen path into the
' matching backing field and raises PropertyChanged under the public property's name so the view
' refreshes. The list-editor command's Executing handler first seeds its dialog from the current
' path. Plain setters raise no change notification, so only those handlers and SetTextMode
' announce changes.
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik
''' <summary>
''' Defines methods and properties for the mode presenter corresponding to the <see cref="OptionsMode"/> view.
''' </summary>
''' <remarks>
''' <para>
''' This class is <b>not</b> intended to be called by client code.
''' </para>
''' </remarks>
Public Class OptionsModePresenter
    Inherits ModePresenterBase

#Region "Fields"

	Private _showUpdateCheckerOptions As ICommandPresenter
    Private _showDiagnosticsWindowCommand As SimpleCommand
    Private _detachTableView As Boolean
	Private _hideThemeSelector As Boolean
	Private _enableTrace As Boolean
	Private _showCloseDocumentsWarningInExportMode As Boolean
	Private _enableLogging As Boolean
	Private _theme As String

	Private _showRecentlyUsedProfiles As Boolean
	Private _availableThemes As New List(Of String)

#End Region

#Region "  Constructors  "

	Friend Sub New(mode As OptionsMode)
        MyBase.New(mode)
		' The host is passed so the command can hand the updater a parent window handle.
		_showUpdateCheckerOptions = New ShowUpdateCheckerOptionsCommand(ServiceContainer, mode.Application.Host)
        ' Assigning to the WithEvents fields is what attaches the Handles methods further down.
        ' Replacing a command later would detach the old instance and attach the new one.
        _browseForLogDirectoryCommand = New BrowseForDirectoryCommand(ServiceContainer, "Modes.OptionsMode.BrowseForCustomActivityDirectoryCommand")
        _browseActivityDirectory = New BrowseForDirectoryCommand(ServiceContainer, "Modes.OptionsMode.BrowseForCustomActivityDirectoryCommand")
        ' The filter offers executables and script files (exe, com, cmd, bat) or any file.
        ' CanExecute is set so the browse button is enabled from the start.
        _browseForListEditorExecutableCommand = New BrowseForFileCommand(ServiceContainer, "Modes.OptionsMode.PropertiesModeGroupBox.BrowseForListEditorExecutableButton", _
																		 "Executables (*.exe)|*.exe;*.com;*.cmd;*.bat|All files (*.*)|*.*", True, False) With {.CanExecute = True}


        ' Routes to ShowLogWindow, which opens the diagnostics window through the concrete
        ' Application type.
        _showDiagnosticsWindowCommand = New SimpleCommand(ServiceContainer, AddressOf ShowLogWindow) With {.CanExecute = True}

		' Runs once here; calling UpdateAvailableThemes again would append a second copy of every
		' theme name.
		UpdateAvailableThemes()
    End Sub

#End Region

#Region "  Properties  "

    Public ReadOnly Property ShowUpdateCheckerOptions As ICommandPresenter
        Get
            Return _showUpdateCheckerOptions
        End Get
    End Property

    Public ReadOnly Property ShowDiagnosticsWindowCommand As SimpleCommand
        Get
            Return _showDiagnosticsWindowCommand
        End Get
    End Property

    ''' <summary>
    ''' CType throws InvalidCastException if Mode.Application is some other IApplication
    ''' implementation.
    ''' </summary>
    Private Sub ShowLogWindow()
        CType(Mode.Application, Application).ShowDiagnosticsWindow()
    End Sub

    Public Property DetachTableView As Boolean
        Get
            Return _detachTableView
        End Get
        Set(value As Boolean)
            _detachTableView = value
        End Set
    End Property

	Public Property HideThemeSelector As Boolean
		Get
			Return _hideThemeSelector
		End Get
		Set(value As Boolean)
			_hideThemeSelector = value
		End Set
	End Property

	Public Property EnableTrace As Boolean
		Get
			Return _enableTrace
		End Get
		Set(value As Boolean)
			_enableTrace = value
		End Set
	End Property

	Public Property ShowCloseDocumentsWarningInExportMode As Boolean
		Get
			Return _showCloseDocumentsWarningInExportMode
		End Get
		Set(value As Boolean)
			_showCloseDocumentsWarningInExportMode = value
		End Set
	End Property

	Public Property EnableLogging As Boolean
		Get
			Return _enableLogging
		End Get
		Set(value As Boolean)
			_enableLogging = value
		End Set
	End Property


	Public Property Theme As String
		Get
			Return _theme
		End Get
        Set(value As String)
			_theme = value.ToString()
		End Set
	End Property

	Public Property ShowRecentlyUsedProfiles As Boolean
		Get
			Return _showRecentlyUsedProfiles
		End Get
		Set(value As Boolean)
			_showRecentlyUsedProfiles = value
		End Set
	End Property

	''' <summary>
	''' Returns the live list, so callers that add or remove items change what the view offers.
	''' </summary>
	Public ReadOnly Property AvailableThemes As List(Of String)
		Get
			Return _availableThemes
		End Get
	End Property

	Private _logDirectoryName As String

	Public Property LogDirectoryName As String
		Get
			Return _logDirectoryName
		End Get
		Set(value As String)
			_logDirectoryName = value
		End Set
	End Property

	Private WithEvents _browseForLogDirectoryCommand As BrowseForDirectoryCommand

	Public ReadOnly Property BrowseForLogDirectoryCommand As BrowseForDirectoryCommand
		Get
			Return _browseForLogDirectoryCommand
		End Get
	End Property

	''' <summary>
	''' Writes the chosen folder straight into the backing field, bypassing the LogDirectoryName
	''' setter. It then raises PropertyChanged itself because that setter would not.
	''' </summary>
	Private Sub _browseForLogDirectoryCommand_Executed(sender As Object, e As EventArgs) Handles _browseForLogDirectoryCommand.Executed
		_logDirectoryName = _browseForLogDirectoryCommand.SelectedDirectoryName
		OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("LogDirectoryName"))
	End Sub

	Private _activityLibraryDirectoryName As String

	Public Property CustomActivityDirectoryName As String
		Get
			Return _activityLibraryDirectoryName
		End Get
		Set(value As String)
			_activityLibraryDirectoryName = value
		End Set
	End Property

	Private _includeDrawingOnSaveAs As Boolean

	Public Property IncludeDrawingOnSaveAs As Boolean
		Get
			Return _includeDrawingOnSaveAs
		End Get
		Set(value As Boolean)
			_includeDrawingOnSaveAs = value
		End Set
	End Property

	Private _showIncludeDrawingDialogOnSaveAs As Boolean

	Public Property ShowIncludeDrawingDialogOnSaveAs As Boolean
		Get
			Return _showIncludeDrawingDialogOnSaveAs
		End Get
		Set(value As Boolean)
			_showIncludeDrawingDialogOnSaveAs = value
		End Set
	End Property

	Private _showListSynchronizationFailedMessage As Boolean

	Public Property ShowListSynchronizationFailedMessage As Boolean
		Get
			Return _showListSynchronizationFailedMessage
		End Get
		Set(value As Boolean)
			_showListSynchronizationFailedMessage = value
		End Set
	End Property

	Private _synchronizeListsAs32BitApplication As Boolean

	Public Property SynchronizeListsAs32BitApplication As Boolean
		Get
			Return _synchronizeListsAs32BitApplication
		End Get
		Set(value As Boolean)
			_synchronizeListsAs32BitApplication = value
		End Set
	End Property

	Private _recordUsageData As Boolean
	Public Property RecordUsageData As Boolean
		Get
			Return _recordUsageData
		End Get
		Set(value As Boolean)
            ' Assigning the current value is ignored; no PropertyChanged is raised in either case.
            If _recordUsageData = value Then Return
            _recordUsageData = value
        End Set
	End Property

    Private _setTextMode As Integer

    ''' <summary>
    ''' Pairs a label with the integer stored in SetTextMode, so a selector bound to
    ''' AvailableSetTextModes can show DisplayName and write Value.
    ''' </summary>
    Public Class SetTextModeOption
        Public Property DisplayName As String
        Public Property Value As Integer
    End Class

    Public Property SetTextMode As Integer
        Get
            Return _setTextMode
        End Get
        Set(value As Integer)
            ' Only a real change raises PropertyChanged. For example, picking the "Paste value"
            ' entry while SetTextMode is already 31 does nothing.
            If _setTextMode = value Then Return
            _setTextMode = value

            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SetTextMode"))
        End Set
    End Property

    ''' <summary>
    ''' The only choices this list offers; their integers are written to SetTextMode as they stand.
    ''' </summary>
    Private _availableSetTextModes As New List(Of SetTextModeOption) From {
        New SetTextModeOption() With {.DisplayName = "Send message", .Value = 3},
        New SetTextModeOption() With {.DisplayName = "Paste value", .Value = 31}
        }
    Public ReadOnly Property AvailableSetTextModes As List(Of SetTextModeOption)
        Get
            Return _availableSetTextModes
        End Get
    End Property

    Private _useOnlineHelp As Boolean

    Public Property UseOnlineHelp As Boolean
        Get
            Return _useOnlineHelp
        End Get
        Set(value As Boolean)
            If _useOnlineHelp = value Then Return
            _useOnlineHelp = value

        End Set
    End Property

    Private WithEvents _browseActivityDirectory As BrowseForDirectoryCommand

    ''' <summary>
    ''' Follows the same pattern as the log directory handler: it writes the backing field of
    ''' CustomActivityDirectoryName and announces that name. The name must match the property for
    ''' the binding to refresh.
    ''' </summary>
    Private Sub _browseActivityDirectory_Executed(sender As Object, e As EventArgs) Handles _browseActivityDirectory.Executed
		_activityLibraryDirectoryName = _browseActivityDirectory.SelectedDirectoryName
		OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("CustomActivityDirectoryName"))
	End Sub

	Public ReadOnly Property BrowseForCustomActivityDirectoryCommand As BrowseForDirectoryCommand
        Get
            Return _browseActivityDirectory
        End Get
    End Property

    Private _listEditorExecutable As String

    Public Property ListEditorExecutable As String
        Get
            Return _listEditorExecutable
        End Get
        Set(value As String)
            _listEditorExecutable = value
        End Set
    End Property

    Private WithEvents _browseForListEditorExecutableCommand As BrowseForFileCommand

    ''' <summary>
    ''' Takes the file picked in the dialog as the list editor path and notifies under
    ''' ListEditorExecutable.
    ''' </summary>
    Private Sub _browseForListEditorExecutableCommand_Executed(sender As Object, e As EventArgs) Handles _browseForListEditorExecutableCommand.Executed
        _listEditorExecutable = _browseForListEditorExecutableCommand.SelectedFileName
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ListEditorExecutable"))
    End Sub


    ''' <summary>
    ''' Runs before the dialog opens, so the dialog starts in the current editor's folder with that
    ''' file preselected. With no current path nothing is set. For C:\Tools\editor.exe the initial
    ''' directory becomes C:\Tools. For a bare name such as editor.exe, GetDirectoryName gives an
    ''' empty string, so only SelectedFileName is seeded.
    ''' </summary>
    Private Sub _browseForListEditorExecutableCommand_Executing(sender As Object, e As EventArgs) Handles _browseForListEditorExecutableCommand.Executing
		If String.IsNullOrEmpty(_listEditorExecutable) Then Return
		Dim initialDirectory = IO.Path.GetDirectoryName(_listEditorExecutable)
        If Not String.IsNullOrEmpty(initialDirectory) Then _browseForListEditorExecutableCommand.InitialDirectory = initialDirectory
        _browseForListEditorExecutableCommand.SelectedFileName = _listEditorExecutable
    End Sub

    Public ReadOnly Property BrowseForListEditorExecutableCommand As BrowseForFileCommand
        Get
            Return _browseForListEditorExecutableCommand
        End Get
    End Property

    Private _disableHomeModeEventHandling As Boolean
    Public Property DisableHomeModeEventHandling As Boolean
        Get
            Return _disableHomeModeEventHandling
        End Get
        Set(value As Boolean)
            _disableHomeModeEventHandling = value

        End Set
    End Property


    Private _showProfileNameInTitleBar As Boolean
    Public Property ShowProfileNameInTitleBar As Boolean
        Get
            Return _showProfileNameInTitleBar
        End Get
        Set(value As Boolean)
            _showProfileNameInTitleBar = value

        End Set
    End Property


#End Region

	''' <summary>
	''' Adds the name of each UserInterfaceTheme member in the order Enum.GetValues returns them,
	''' which is the order of their underlying values.
	''' </summary>
	Private Sub UpdateAvailableThemes()
		For Each themeValue In [Enum].GetValues(GetType(UserInterfaceTheme))
			_availableThemes.Add(themeValue.ToString())
		Next
	End Sub


End Class
End Namespace
