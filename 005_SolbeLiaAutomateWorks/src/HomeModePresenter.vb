Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

''' <summary>
''' Presenter of a home mode: the other modes the user can start from here, and the offer of an
''' available update while there is one. The modes need a valid licence, except the licence
''' activation (opened as a dialog) and the settings.
''' </summary>
Public Class HomeModePresenter
    Inherits TypedModePresenter(Of HomeMode)
    Implements IHomeModePresenter

    Private ReadOnly _availableModes As New List(Of AvailableModePresenter)
    Private _availableUpdate As AvailableUpdatePresenter

    Protected Sub New(mode As HomeMode)
        MyBase.New(mode)
        For Each descriptor In mode.Application.AvailableModes
            If GetType(HomeMode).IsAssignableFrom(descriptor.ModeType) Then Continue For
            Dim opensWithoutLicense = GetType(ActivationMode).IsAssignableFrom(descriptor.ModeType) OrElse GetType(SettingsMode).IsAssignableFrom(descriptor.ModeType)
            _availableModes.Add(New AvailableModePresenter(mode.Application, descriptor, GetType(ActivationMode).IsAssignableFrom(descriptor.ModeType), opensWithoutLicense))
        Next
    End Sub

    Public ReadOnly Property AvailableModes As IEnumerable(Of IAvailableModePresenter) Implements IHomeModePresenter.AvailableModes
        Get
            Return _availableModes.ToArray()
        End Get
    End Property

    Public ReadOnly Property Header As String Implements IHomeModePresenter.Header
        Get
            Return Me.GetType().ToString()
        End Get
    End Property

    ''' <summary>
    ''' The offer of a newer version, or Nothing.
    ''' </summary>
    Public ReadOnly Property AvailableUpdate As AvailableUpdatePresenter
        Get
            Return _availableUpdate
        End Get
    End Property

    ''' <summary>
    ''' Offers the given version unless the user skipped it or hid updates in this session.
    ''' </summary>
    Public Sub ShowAvailableUpdate(version As Version, updateUrl As String)
        Dim application = DirectCast(Mode.Application, Application)
        Dim settings = TryCast(application.Settings, RegistrySettings)
        If application.HideUpdates Then Return
        If settings IsNot Nothing AndAlso version.Equals(settings.UpdateCheckerSkipVersion) Then Return
        _availableUpdate = New AvailableUpdatePresenter(Me, version, updateUrl)
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AvailableUpdate)))
    End Sub

    Public Sub ClearAvailableUpdate()
        _availableUpdate = Nothing
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AvailableUpdate)))
    End Sub

End Class
