' Wraps one application mode descriptor as a presenter that a view can show and trigger. The
' constructor reads the descriptor's description and tooltip once and keeps those values. It also
' builds an ActivateModeCommandPresenter from the application's license and the constructor flags.
' The view then reaches that command only through its ICommand interface.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Security
Imports System.Windows.Input
Public Class AvailableModePresenter
    Inherits TypedModePresenter(Of HomeMode)
    Implements IAvailableModePresenter

    Private _license As ILicense
    Private _activateModeCommand As ActivateModeCommandPresenter
    Private _description As String
    Private _toolTip As String

    Friend Sub New(application As IApplication, mode As IApplicationModeDescriptor, Optional activateAsDialog As Boolean = False, Optional canAlwaysExecute As Boolean = True)
        MyBase.New(application)
        _license = application.License
        ' The command gets the mode, the license and canAlwaysExecute; with the default of True
        ' for canAlwaysExecute, the command is built to stay executable.
        _activateModeCommand = New ActivateModeCommandPresenter(application, mode, application.License, canAlwaysExecute, Nothing)
        ' Set after construction, because the command's constructor takes no dialog flag; it
        ' defaults to False here.
        _activateModeCommand.ActivateAsDialog = activateAsDialog
        _description = mode.Description
        _toolTip = mode.ToolTip
    End Sub

    Public ReadOnly Property License As ILicense
        Get
            Return _license
        End Get
    End Property

    ''' <summary>
    ''' Exposed as ICommand so bindings see only Execute/CanExecute, not the presenter type.
    ''' </summary>
    Public ReadOnly Property ActivateModeCommand As ICommand Implements IAvailableModePresenter.ActivateModeCommand
        Get
            Return _activateModeCommand
        End Get
    End Property

    ReadOnly Property Description As String Implements IAvailableModePresenter.Description
        Get
            Return _description
        End Get
    End Property

    ReadOnly Property ToolTip As String Implements IAvailableModePresenter.ToolTip
        Get
            Return _toolTip
        End Get
    End Property
End Class
