' Holds the data and three commands behind a notice that a newer version is available, shown in
' home mode. The constructor stores the home presenter, the offered version and the update URL,
' then builds the translated header and message once, so later language changes do not reach them.
' Each command gets this presenter when it is created and reads HomeModePresenter, Version or
' UpdateUrl only when it runs.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Public Class AvailableUpdatePresenter
    Inherits TypedModePresenter(Of HomeMode)
    Private _updateUrl As String
    Private _homeModePresenter As HomeModePresenter
    Private _version As Version
    Private _header As String
    Private _message As String
    ''' <summary>
    ''' Field initializers run after MyBase.New but before the constructor body, so the commands can
    ''' read ServiceContainer here even though the fields for the home presenter, version and URL
    ''' are still unset.
    ''' </summary>
    Private _notNowCommand As New NotNowCommand(Me)
    Private _skipCommand As New SkipCommand(Me)
    Private _updateCommand As New UpdateCommand(Me)

    Friend Sub New(homeModePresenter As HomeModePresenter, version As Version, updateUrl As String)
        MyBase.New(homeModePresenter.Mode)
        _version = version
        _homeModePresenter = homeModePresenter
        _updateUrl = updateUrl
        UpdateStrings()
    End Sub

    Public ReadOnly Property UpdateUrl As String
        Get
            Return _updateUrl
        End Get
    End Property

    Public ReadOnly Property HomeModePresenter As HomeModePresenter
        Get
            Return _homeModePresenter
        End Get
    End Property

    Public ReadOnly Property Version As Version
        Get
            Return _version
        End Get
    End Property

    Public ReadOnly Property Header As String
        Get
            Return _header
        End Get
    End Property

    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property NotNowCommand As ICommandPresenter
        Get
            Return _notNowCommand
        End Get
    End Property
    Public ReadOnly Property SkipCommand As ICommandPresenter
        Get
            Return _skipCommand
        End Get
    End Property
    Public ReadOnly Property UpdateCommand As ICommandPresenter
        Get
            Return _updateCommand
        End Get
    End Property

    Private Sub UpdateStrings()
        Dim translationProvider As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
        _header = translationProvider.Translate("Modes.HomeMode.UpdateChecker.Header")
        _message = String.Format(translationProvider.Translate("Modes.HomeMode.UpdateChecker.Message"), My.Application.Info.Version, _version)
    End Sub

End Class
