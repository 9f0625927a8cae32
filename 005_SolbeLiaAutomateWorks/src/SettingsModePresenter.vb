Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

''' <summary>
''' Base of the settings presenters: the edited values are read from the settings by RevertChanges
''' and written back and saved by ApplyChanges. OK applies and returns home, Apply applies, Cancel
''' reverts and returns home.
''' </summary>
Public Class SettingsModePresenter
    Inherits TypedModePresenter(Of SettingsMode)
    Implements ISettingsModePresenter

    Private _hasChanges As Boolean
    Private ReadOnly _okCommand As SimpleCommand
    Private ReadOnly _applyCommand As SimpleCommand
    Private ReadOnly _cancelCommand As SimpleCommand

    Protected Sub New(mode As SettingsMode)
        MyBase.New(mode)
        _okCommand = New SimpleCommand(ServiceContainer, Sub()
                                                             ApplyChanges()
                                                             DirectCast(Me.Mode.Application, Application).ActivateHomeMode()
                                                         End Sub) With {.CanExecute = True}
        _applyCommand = New SimpleCommand(ServiceContainer, AddressOf ApplyChanges)
        _cancelCommand = New SimpleCommand(ServiceContainer, Sub()
                                                                 RevertChanges()
                                                                 DirectCast(Me.Mode.Application, Application).ActivateHomeMode()
                                                             End Sub) With {.CanExecute = True}
    End Sub

    Public ReadOnly Property HasChanges As Boolean Implements ISettingsModePresenter.HasChanges
        Get
            Return _hasChanges
        End Get
    End Property

    Public ReadOnly Property OkCommand As ICommandPresenter Implements ISettingsModePresenter.OkCommand
        Get
            Return _okCommand
        End Get
    End Property

    Public ReadOnly Property ApplyCommand As ICommandPresenter Implements ISettingsModePresenter.ApplyCommand
        Get
            Return _applyCommand
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommandPresenter Implements ISettingsModePresenter.CancelCommand
        Get
            Return _cancelCommand
        End Get
    End Property

    Protected Sub UserMadeChanges()
        SetHasChanges(True)
    End Sub

    Private Sub SetHasChanges(value As Boolean)
        _hasChanges = value
        _applyCommand.CanExecute = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasChanges)))
    End Sub

    ''' <summary>
    ''' Reads the edited values from the settings; overrides read theirs before calling the base.
    ''' </summary>
    Public Overridable Sub RevertChanges()
        SetHasChanges(False)
    End Sub

    ''' <summary>
    ''' Saves the settings; overrides write their values before calling the base.
    ''' </summary>
    Public Overridable Sub ApplyChanges()
        Mode.Application.Settings.Save()
        SetHasChanges(False)
        TryCast(Mode.Application, Application)?.OnSettingsChanged(EventArgs.Empty)
    End Sub

End Class

''' <summary>
''' Settings of the add-in and the stand-alone program: the PDMWorks Workgroup login, the SolidWorks
''' to use, the language, the project folders and the debug menu.
''' </summary>
Public Class AutomateWorksSettingsModePresenter
    Inherits SettingsModePresenter

    Private _pdmWorksUserName As String
    Private _pdmWorksPassword As String
    Private _pdmWorksVaultComputerName As String
    Private _pdmWorksRequestPort As Integer
    Private _pdmWorksDataPort As Integer
    Private _solidWorksProgIdToUse As String
    Private _language As String
    Private _projectDirectoryName As String
    Private _projectTemplateDirectoryName As String
    Private _showDebugMenu As Boolean

    Friend Sub New(mode As AutomateWorksSettingsMode)
        MyBase.New(mode)
    End Sub

    Private ReadOnly Property Settings As RegistrySettings
        Get
            Return DirectCast(Mode.Application.Settings, RegistrySettings)
        End Get
    End Property

    Private Sub SetValue(Of T)(ByRef field As T, value As T, propertyName As String)
        If Object.Equals(field, value) Then Return
        field = value
        OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
        UserMadeChanges()
    End Sub

    Public Property PdmWorksUserName As String
        Get
            Return _pdmWorksUserName
        End Get
        Set(value As String)
            SetValue(_pdmWorksUserName, value, NameOf(PdmWorksUserName))
        End Set
    End Property

    Public Property PdmWorksPassword As String
        Get
            Return _pdmWorksPassword
        End Get
        Set(value As String)
            SetValue(_pdmWorksPassword, value, NameOf(PdmWorksPassword))
        End Set
    End Property

    Public Property PdmWorksVaultComputerName As String
        Get
            Return _pdmWorksVaultComputerName
        End Get
        Set(value As String)
            SetValue(_pdmWorksVaultComputerName, value, NameOf(PdmWorksVaultComputerName))
        End Set
    End Property

    Public Property PdmWorksRequestPort As Integer
        Get
            Return _pdmWorksRequestPort
        End Get
        Set(value As Integer)
            SetValue(_pdmWorksRequestPort, value, NameOf(PdmWorksRequestPort))
        End Set
    End Property

    Public Property PdmWorksDataPort As Integer
        Get
            Return _pdmWorksDataPort
        End Get
        Set(value As Integer)
            SetValue(_pdmWorksDataPort, value, NameOf(PdmWorksDataPort))
        End Set
    End Property

    Public Property SolidWorksProgIdToUse As String
        Get
            Return _solidWorksProgIdToUse
        End Get
        Set(value As String)
            SetValue(_solidWorksProgIdToUse, value, NameOf(SolidWorksProgIdToUse))
        End Set
    End Property

    Public Property Language As String
        Get
            Return _language
        End Get
        Set(value As String)
            SetValue(_language, value, NameOf(Language))
        End Set
    End Property

    Public Property ProjectDirectoryName As String
        Get
            Return _projectDirectoryName
        End Get
        Set(value As String)
            SetValue(_projectDirectoryName, value, NameOf(ProjectDirectoryName))
        End Set
    End Property

    Public Property ProjectTemplateDirectoryName As String
        Get
            Return _projectTemplateDirectoryName
        End Get
        Set(value As String)
            SetValue(_projectTemplateDirectoryName, value, NameOf(ProjectTemplateDirectoryName))
        End Set
    End Property

    Public Property ShowDebugMenu As Boolean
        Get
            Return _showDebugMenu
        End Get
        Set(value As Boolean)
            SetValue(_showDebugMenu, value, NameOf(ShowDebugMenu))
        End Set
    End Property

    Public Overrides Sub RevertChanges()
        PdmWorksUserName = Settings.PdmWorksUserName
        PdmWorksPassword = Settings.PdmWorksPassword
        PdmWorksVaultComputerName = Settings.PdmWorksVaultComputerName
        PdmWorksRequestPort = Settings.PdmWorksRequestPort
        PdmWorksDataPort = Settings.PdmWorksDataPort
        SolidWorksProgIdToUse = Settings.SolidWorksProgIdToUse
        Language = Settings.Language
        ProjectDirectoryName = Settings.ProjectDirectoryName
        ProjectTemplateDirectoryName = Settings.ProjectTemplateDirectoryName
        ShowDebugMenu = Settings.ShowDebugMenu
        MyBase.RevertChanges()
    End Sub

    Public Overrides Sub ApplyChanges()
        Settings.PdmWorksUserName = PdmWorksUserName
        Settings.PdmWorksPassword = PdmWorksPassword
        Settings.PdmWorksVaultComputerName = PdmWorksVaultComputerName
        Settings.PdmWorksRequestPort = PdmWorksRequestPort
        Settings.PdmWorksDataPort = PdmWorksDataPort
        Settings.SolidWorksProgIdToUse = SolidWorksProgIdToUse
        Settings.Language = Language
        Settings.ProjectDirectoryName = ProjectDirectoryName
        Settings.ProjectTemplateDirectoryName = ProjectTemplateDirectoryName
        Settings.ShowDebugMenu = ShowDebugMenu
        MyBase.ApplyChanges()
    End Sub

End Class
