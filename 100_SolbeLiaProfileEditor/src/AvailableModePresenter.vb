' Adapts one available application mode for display. It reads the mode descriptor's description
' and tooltip once, at construction, and wraps activation of that mode in a command presenter
' built with the application's license. Later changes to the descriptor do not reach the texts
' returned here.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Public Class AvailableModePresenter
  Inherits PresenterBase
  Implements IAvailableModePresenter

#Region "Private: Fields"

  Private _license As ILicense
  Private _activateModeCommand As ICommandPresenter
  Private _description As String
  Private _toolTip As String

#End Region

#Region "Friend: Constructor"

  Friend Sub New(application As IApplication, mode As IApplicationModeDescriptor)
    MyBase.New(application)
    ' Views activate the mode only through this command, which ActivateModeCommand exposes.
    _activateModeCommand = New ActivateModeCommandPresenter(application, mode, application.License, True, Nothing)
    _description = mode.Description
    _toolTip = mode.ToolTip
  End Sub

#End Region

#Region "Public: Properties"

  Public ReadOnly Property License As ILicense
    Get
      Return _license
    End Get
  End Property

  Public ReadOnly Property ActivateModeCommand As System.Windows.Input.ICommand Implements IAvailableModePresenter.ActivateModeCommand
    Get
      Return _activateModeCommand
    End Get
  End Property

  Public ReadOnly Property Description As String Implements IAvailableModePresenter.Description
    Get
      Return _description
    End Get
  End Property

  Public ReadOnly Property ToolTip As String Implements IAvailableModePresenter.ToolTip
    Get
      Return _toolTip
    End Get
  End Property

#End Region

End Class
