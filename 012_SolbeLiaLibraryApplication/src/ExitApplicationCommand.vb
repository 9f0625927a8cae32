' Menu command that closes the application host; it is enabled only for stand-alone and trial host
' types.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
Public Class ExitApplicationCommand
  Inherits ApplicationMenuItem

  Private ReadOnly _host As IApplicationHost

  Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
    MyBase.New(parent, applicationPresenter)

    ' The host is resolved once, at construction, and any other host type leaves the command
    ' unavailable.
    _host = ServiceContainer.GetService(Of IApplicationHost)

    Select Case _host.HostType
      Case ApplicationHostType.StandAlone, ApplicationHostType.TrialVersion
        CanExecute = True
      Case Else
        CanExecute = False
    End Select

  End Sub

  Public ReadOnly Property Host() As IApplicationHost
    Get
      Return _host
    End Get
  End Property

  Protected Overrides Sub DoExecute(parameter As Object)
    ' The base execution runs before the host is closed.
    MyBase.DoExecute(parameter)
    
    _host.Close()
    
  End Sub

End Class
End Namespace
