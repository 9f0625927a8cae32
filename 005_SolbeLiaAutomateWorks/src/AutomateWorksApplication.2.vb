' Configures the AutomateWorks application on top of the shared Application base and reports its
' usage. The constructor fills the base identity settings (data folder, registry keys, solution,
' product id, help, server, product key, application id), then creates the command,
' selection-validation, modeless-dialog and selection-settings managers. SendUsageAsync overrides
' the base hook to upload usage through the AutomateWorks6 recorder and trace the result.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.UsageRecorder
Imports System.Diagnostics
Imports SolbeLia.AutomateWorks.UsageProxy
Imports SolbeLia.Library.Resources
Imports SolbeLia.Wpf.AutomateWorks.Api
Imports SolbeLia.Interfaces.AutomateWorks

Partial Public Class AutomateWorksApplication
  Inherits Application


  Public Sub New(host As SolbeLia.Interfaces.Application.IApplicationHost)
    ' The base constructor runs first, so every property below overwrites whatever defaults it
    ' sets.
    MyBase.New(host)
    DataFolderName = "Traffic"
    RegistryProductString = Application_NoLocalize.AutomateWorks
    RegistrySubProductString = Application_NoLocalize.AutomateWorks_SubKey
    SolutionName = "AutomateWorks_2014"
    ProductId = 3
    HtmlHelpName = Application_NoLocalize.AutomateWorksHtmlHelpName
    ServerName = "Cad"
    ProductKeyString = Application_NoLocalize.AutomateWorks
    ApplicationId = SolbeLia.Interfaces.Security.Application.AutomateWorks

    CommandManagerObject = New CommandManager()

    ' The fluent chain produces the user choice that the validation manager below needs, so it
    ' must be built before that manager.
    Dim userChoice = (New SolbeLia.Wpf.AutomateWorks.Api.UserChoice()) _
      .ForAutomateWorks() _
      .WithDefaultChoice()

    SelectableObjectValidationManagerObject = New SelectionValidationManager(userChoice, AssemblyNameConstants.AutomateWorks)
    ModelessDialogFactoryObject = New ModelessDialogFactory()

    SelectionSettingsManagerObject = New SelectionSettingsManager()
  End Sub

  Protected Overrides Async Function SendUsageAsync() As System.Threading.Tasks.Task
    Try
      Trace.TraceInformation("Sending usage data...", GetType(Library.Application.Application).Name)
      Dim usageSuccess = Await UsageProxy.AutomateWorks6.UsageRecorder.SendUsageToServer()
      ' A False result is not logged, so only success leaves an information trace.
      If usageSuccess Then
        Trace.TraceInformation("Sending usae data succeeded.", GetType(Library.Application.Application).Name)
      End If
    Catch e As Exception
      Trace.TraceError("Failed to send usage data: {0}", e.Message, GetType(Library.Application.Application).Name)
    End Try
  End Function
End Class
