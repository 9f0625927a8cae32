' Runs two modes of the profile editor: the welcome screen, and the options page.
' WelcomeScreenPresenter wraps the home mode and builds its commands once, in its constructor. It
' offers the other modes the application lists, plus commands to open a profile, go home or start
' the profile wizard, and each of these hides the welcome screen. OptionsMode copies the
' application settings into an OptionsModePresenter in Activate. Terminate copies the edited
' values back, writes them to the registry and refreshes the theme, so Activate must run before
' Terminate.
Imports System.ComponentModel
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Controls
Imports SolbeLia.Library.Settings
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    Public Class WelcomeScreenPresenter
        Inherits ModePresenterBase
        Private _homeMode As HomeMode
        Private WithEvents _activateHomeModeCommand As HomeCommand
        Private WithEvents _openProfileCommand As OpenProfileCommand
        Private _profileWizardMode As AvailableModePresenter
        Private WithEvents _activateProfileWizardCommand As ActivateModeCommandPresenter
        Private _availableModes As List(Of AvailableModePresenter) = New List(Of AvailableModePresenter)


        Friend Sub New(homeMode As HomeMode)
            MyBase.New(homeMode)
            _homeMode = homeMode
            ' The mode list and commands are built only here, so modes added to the application
            ' later never show up in this presenter.
            UpdateAvailableModes()

        End Sub


        Public ReadOnly Property HomeMode As HomeMode
            Get
                Return _homeMode
            End Get
        End Property

        Public ReadOnly Property ActivateHomeModeCommand As HomeCommand
            Get
                Return _activateHomeModeCommand
            End Get
        End Property

        Public ReadOnly Property OpenProfileCommand As OpenProfileCommand
            Get
                Return _openProfileCommand
            End Get
        End Property

        Public ReadOnly Property ProfileWizardMode As AvailableModePresenter
            Get
                Return _profileWizardMode
            End Get
        End Property

        Public ReadOnly Property ActivateProfileWizardCommand As ActivateModeCommandPresenter
            Get
                Return _activateProfileWizardCommand
            End Get
        End Property

        Private Sub UpdateAvailableModes()
            For Each modeDescriptor In _homeMode.Application.AvailableModes
                ' Skips the home mode itself by comparing keys, so the welcome screen never offers
                ' a command to switch to the mode it belongs to.
                If Not modeDescriptor.Key.Equals(_homeMode.Key) Then
                    _availableModes.Add(New AvailableModePresenter(_homeMode.Application, modeDescriptor))
                End If
            Next

            With _homeMode.Application
                _openProfileCommand = New OpenProfileCommand(DirectCast(Mode.Application, Application), "Modes.HomeMode.Profile.OpenProfileCommand")
                _activateHomeModeCommand = New HomeCommand(Me, True)
                ' The wizard presenter is looked up by the ProfileWizardMode type, not by key, and
                ' its activate command is exposed below so its Executed event can be handled here.
                _profileWizardMode = New AvailableModePresenter(_homeMode.Application, .AvailableModes.FirstOrDefault(Function(d) d.ModeType Is GetType(ProfileWizardMode)))
                _activateProfileWizardCommand = _profileWizardMode.ActivateModeCommand
                ' The home command is enabled explicitly after it is built, so it can run even
                ' when no other state has enabled it.
                _activateHomeModeCommand.CanExecute = True
            End With
        End Sub


        Public ReadOnly Property AvailableModes As IEnumerable(Of AvailableModePresenter)
            Get
                ' Returns an array copy, so callers can read the modes but cannot add to or remove
                ' from the internal list.
                Return _availableModes.ToArray()
            End Get
        End Property

        Public ReadOnly Property Header As String
            Get
                ' Type.ToString gives the full type name, for example
                ' "SolbeLia.ObveVik.WelcomeScreenPresenter".
                Return Me.GetType.ToString
            End Get
        End Property

        ''' <summary>
        ''' Records the usage event, then clears ShowWelcomeScreen and sets WelcomeScreenWasClosed
        ''' before switching to the home mode, so the welcome screen does not open again.
        ''' </summary>
        Private Sub _openProfileCommand_Executed(sender As Object, e As EventArgs) Handles _openProfileCommand.Executed
            UsageProxy.ObveVik6.HomeMode.OpenProfile()
            _homeMode.Application.ShowWelcomeScreen = False
            _homeMode.Application.WelcomeScreenWasClosed = True
            _homeMode.Application.ActivateHomeMode()

        End Sub

        ''' <summary>
        ''' Handles Executing rather than Executed, so the welcome-screen flags are set before the
        ''' home command does its own work.
        ''' </summary>
        Private Sub _activateHomeModeCommand_Executing(sender As Object, e As EventArgs) Handles _activateHomeModeCommand.Executing
            _homeMode.Application.ShowWelcomeScreen = False
            _homeMode.Application.WelcomeScreenWasClosed = True
        End Sub

        ''' <summary>
        ''' Sets the same two flags as the other handlers, after the wizard mode command has run.
        ''' </summary>
        Private Sub _activateProfileWizardCommand_Executed(sender As Object, e As EventArgs) Handles _activateProfileWizardCommand.Executed
            _homeMode.Application.ShowWelcomeScreen = False
            _homeMode.Application.WelcomeScreenWasClosed = True
        End Sub


    End Class


    <Interfaces.Application.ModeAttribute>
    Public Class OptionsMode
        Inherits ModeBase


        Public Sub New(application As Interfaces.Application.IApplication)
            MyBase.New(application)
        End Sub

        ''' <summary>
        ''' The usage-recording object is created in Activate and disposed at the end of Terminate,
        ''' so it stays alive for as long as the options page is open.
        ''' </summary>
        Private _optionsState As IDisposable

        Public Overrides Sub Activate()
            MyBase.Activate()

            _optionsState = New UsageProxy.ObveVik6.OptionsMode

            Dim optionsPresenter = New OptionsModePresenter(Me)

            With Me.Application.Settings
                optionsPresenter.DetachTableView = .DetachTableView
                optionsPresenter.CustomActivityDirectoryName = .CustomActivityDirectoryName
                optionsPresenter.BrowseForCustomActivityDirectoryCommand.SelectedDirectoryName = .CustomActivityDirectoryName
                optionsPresenter.IncludeDrawingOnSaveAs = .IncludeDrawingOnSaveAs
                optionsPresenter.ShowIncludeDrawingDialogOnSaveAs = .ShowIncludeDrawingDialogOnSaveAs
                ' The theme selector is always shown; this value does not come from the settings.
                optionsPresenter.HideThemeSelector = False
                optionsPresenter.EnableTrace = .EnableTrace
                optionsPresenter.EnableLogging = .EnableLogging
                optionsPresenter.LogDirectoryName = .LogDirectoryName
                ' The setting stores a suppress flag while the presenter shows a show flag, so the
                ' value is inverted here and inverted back in Terminate.
                optionsPresenter.ShowListSynchronizationFailedMessage = Not .SuppressListSynchronizationFailedMessage
                optionsPresenter.ShowCloseDocumentsWarningInExportMode = .ShowCloseDocumentsWarningInExportMode
                optionsPresenter.SynchronizeListsAs32BitApplication = .SynchronizeListsAs32BitApplication
                optionsPresenter.SetTextMode = .SaveAsDialogSetTextMode
                optionsPresenter.RecordUsageData = .RecordUsageData
                optionsPresenter.UseOnlineHelp = .UseOnlineHelp
                optionsPresenter.ListEditorExecutable = .ListEditorExecutable
                optionsPresenter.Theme = .Theme
                optionsPresenter.ShowRecentlyUsedProfiles = .ShowRecentlyUsedProfiles
                optionsPresenter.DisableHomeModeEventHandling = .DisableHomeModeEventHandling
                optionsPresenter.ShowProfileNameInTitleBar = .ShowProfileNameInTitleBar
            End With

            Me.Presenter = optionsPresenter
        End Sub

        Public Overrides Sub Terminate()
            MyBase.Terminate()
            ' The cast assumes Activate ran first and set Presenter to an OptionsModePresenter.
            Dim optionsPresenter = DirectCast(Me.Presenter, OptionsModePresenter)
            With Me.Application.Settings
                .DetachTableView = optionsPresenter.DetachTableView
                .CustomActivityDirectoryName = optionsPresenter.CustomActivityDirectoryName
                .IncludeDrawingOnSaveAs = optionsPresenter.IncludeDrawingOnSaveAs
                .ShowIncludeDrawingDialogOnSaveAs = optionsPresenter.ShowIncludeDrawingDialogOnSaveAs
                .ShowCloseDocumentsWarningInExportMode = optionsPresenter.ShowCloseDocumentsWarningInExportMode
                .EnableTrace = optionsPresenter.EnableTrace
                .EnableLogging = optionsPresenter.EnableLogging
                .LogDirectoryName = optionsPresenter.LogDirectoryName
                .SuppressListSynchronizationFailedMessage = Not optionsPresenter.ShowListSynchronizationFailedMessage
                .SynchronizeListsAs32BitApplication = optionsPresenter.SynchronizeListsAs32BitApplication
                .SaveAsDialogSetTextMode = optionsPresenter.SetTextMode
                .RecordUsageData = optionsPresenter.RecordUsageData
                .UseOnlineHelp = optionsPresenter.UseOnlineHelp
                .ListEditorExecutable = optionsPresenter.ListEditorExecutable
                .DisableHomeModeEventHandling = optionsPresenter.DisableHomeModeEventHandling
                .ShowProfileNameInTitleBar = optionsPresenter.ShowProfileNameInTitleBar
                ' Theme and ShowRecentlyUsedProfiles are assigned only after this WriteToRegistry
                ' call.
                .WriteToRegistry()
                Dim helpService = Application.GetService(Of Interfaces.Application.IHelpService)()
                If helpService IsNot Nothing Then
                    helpService.UseOnlineHelp = optionsPresenter.UseOnlineHelp
                End If
                ' The comparison must come before the assignment below, because the theme change
                ' is recorded only when the chosen theme differs from the stored one.
                If .Theme <> optionsPresenter.Theme Then
                    UsageProxy.ObveVik6.OptionsMode.ThemeWasChanged("Theme was changed to " & optionsPresenter.Theme, optionsPresenter.Theme)
                    .Theme = optionsPresenter.Theme
                End If


                .ShowRecentlyUsedProfiles = optionsPresenter.ShowRecentlyUsedProfiles
            End With

            Dim source = New SettingResource With {.RegistryKeyName = "Software\GarneRia Software\ObveVik Profile Editor"}
            ' RecordUsageData is also written into its own setting resource as an
            ' invariant-culture string ("True" or "False").
            source.Sections("UsageRecorder").Settings("RecordUsageData").Value = optionsPresenter.RecordUsageData.ToString(System.Globalization.CultureInfo.InvariantCulture)
            source.WriteToRegistry()

            ' UpdateTheme runs after the new theme is stored, so it uses the value chosen on the
            ' options page.
            Me.Application.UpdateTheme()
            _optionsState.Dispose()
        End Sub

    End Class

End Namespace
