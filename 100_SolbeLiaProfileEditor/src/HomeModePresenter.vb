' Presents the home mode. The constructor keeps the owning mode, collects a presenter for every
' other mode the application offers, and creates the create-profile and edit-profile commands
' bound to that mode. The properties hand these out as they are, except AvailableModes, which
' copies the list into a new array on each read.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library

Public Class HomeModePresenter
    Inherits PresenterBase

    Private _homeMode As HomeMode
    Private _activationMode As AvailableModePresenter
    Private _automateMode As AvailableModePresenter
    Private _availableModes As List(Of AvailableModePresenter)
    Private _createNewProfileCommand As ICommandPresenter
    Private _editExistingProfileCommand As ICommandPresenter

    Friend Sub New(homeMode As HomeMode)
        MyBase.New(homeMode.Application)

        _availableModes = New List(Of AvailableModePresenter)
        _homeMode = homeMode

        ' This must run after the list is created and the mode is stored, because the loop reads
        ' the mode's Application and Key and adds to the list; running it earlier would throw a
        ' NullReferenceException.
        UpdateAvailableModes()

        _createNewProfileCommand = New CreateNewProfileCommand(_homeMode)
        _editExistingProfileCommand = New EditExistingProfileCommand(_homeMode)
    End Sub


    Public ReadOnly Property HomeMode As HomeMode
        Get
            Return _homeMode
        End Get
    End Property

    Public ReadOnly Property ActivationMode As AvailableModePresenter
        Get
            Return _activationMode
        End Get
    End Property

    Public ReadOnly Property AutomateMode As AvailableModePresenter
        Get
            Return _automateMode
        End Get
    End Property

    Private Sub UpdateAvailableModes()
        For Each modeDescriptor In _homeMode.Application.AvailableModes
            ' The home mode leaves itself out by key: with modes keyed A, Home and B, the list
            ' ends up holding presenters for A and B only.
            If Not modeDescriptor.Key.Equals(_homeMode.Key) Then
                _availableModes.Add(New AvailableModePresenter(_homeMode.Application, modeDescriptor))
            End If
        Next

    End Sub


    Public ReadOnly Property AvailableModes As IAvailableModePresenter()
        Get
            Return _availableModes.ToArray
        End Get
    End Property


    Public ReadOnly Property Header As String
        Get
            Return Me.GetType.ToString
        End Get
    End Property


    Public ReadOnly Property CreateNewProfileCommand As ICommandPresenter
        Get
            Return _createNewProfileCommand
        End Get
    End Property

    Public ReadOnly Property EditExistingProfileCommand As ICommandPresenter
        Get
            Return _editExistingProfileCommand
        End Get
    End Property

End Class
