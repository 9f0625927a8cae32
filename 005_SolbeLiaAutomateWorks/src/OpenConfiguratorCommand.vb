Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Library.Application

''' <summary>
''' Asks for a configurator workbook, a spreadsheet file (*.xl*), makes it the application's
''' configurator and activates the mode that works on it.
''' </summary>
Public MustInherit Class OpenConfiguratorCommand
    Inherits ApplicationMenuItem

    Protected Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
        CanExecute = True
    End Sub

    ''' <summary>
    ''' Activates the mode that works on the configurator.
    ''' </summary>
    Protected MustOverride Sub ActivateMode(application As Application)

    ''' <summary>
    ''' Makes the file the configurator and activates the mode; a file that is not a spreadsheet
    ''' is reported and left alone.
    ''' </summary>
    Public Function OpenConfigurator(fileName As String) As Boolean
        Dim application = DirectCast(ApplicationPresenter.Application, Application)
        If Not Path.GetExtension(fileName).StartsWith(".xl", StringComparison.OrdinalIgnoreCase) Then
            Dim messages = application.GetService(Of IMessageService)()
            If messages IsNot Nothing Then messages.ReportMessage(Severity.Error, String.Format("{0} is not a configurator workbook.", Path.GetFileName(fileName)), Me.GetType().Name, Nothing)
            Return False
        End If
        application.ConfiguratorFileName = fileName
        ActivateMode(application)
        Return True
    End Function

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Dim browseCommand As New BrowseForFileCommand(ServiceContainer, String.Empty, "Excel workbooks (*.xl*)|*.xl*|All files (*.*)|*.*", True, False)
        AddHandler browseCommand.Executed, Sub(sender As Object, e As EventArgs)
                                               If DirectCast(e, DialogResultEventArgs).Result = Windows.Forms.DialogResult.OK Then OpenConfigurator(browseCommand.SelectedFileName)
                                           End Sub
        DirectCast(browseCommand, Windows.Input.ICommand).Execute(parameter)
    End Sub

End Class

Public Class OpenConfiguratorForRunningCommand
    Inherits OpenConfiguratorCommand

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
    End Sub

    Protected Overrides Sub ActivateMode(application As Application)
        application.ActivateRunMode(False, True)
    End Sub

End Class

Public Class OpenConfiguratorForEditingCommand
    Inherits OpenConfiguratorCommand

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
    End Sub

    Protected Overrides Sub ActivateMode(application As Application)
        application.ActivateLinkMode()
    End Sub

End Class
