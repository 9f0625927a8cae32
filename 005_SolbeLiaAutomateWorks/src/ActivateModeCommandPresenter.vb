Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

''' <summary>
''' Activates a mode of the application, gated by the licence like the library's command; a mode
''' marked ActivateAsDialog opens in a dialog over the active mode.
''' </summary>
Public Class ActivateModeCommandPresenter
    Inherits Library.Application.ActivateModeCommandPresenter

    Public Sub New(application As IApplication, modeDescriptor As IApplicationModeDescriptor, license As ILicense, canAlwaysExecute As Boolean, parameters As Object())
        MyBase.New(application, modeDescriptor, license, canAlwaysExecute, parameters)
    End Sub

    Public Property ActivateAsDialog As Boolean

    Protected Overrides Sub DoExecute(parameter As Object)
        If Not ActivateAsDialog Then
            MyBase.DoExecute(parameter)
            Return
        End If
        OnExecuting(EventArgs.Empty)
        Application.ActivateModeAsDialog(ModeDescriptor)
        OnExecuted(EventArgs.Empty)
    End Sub

End Class
