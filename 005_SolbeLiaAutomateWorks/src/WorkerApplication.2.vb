' Configures the worker flavour of the AutomateWorks application and reports its usage. The
' identity settings match AutomateWorksApplication, but the user choice comes from
' UserChoice.Create(), the validation manager uses the worker assembly name, and no
' selection-settings manager is assigned. SendUsageAsync uploads through the worker's own recorder
' and only traces the outcome.
Imports System.Diagnostics
Imports SolbeLia.AutomateWorks.UsageProxy
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Resources

Partial Public Class WorkerApplication
  Inherits Application

  Public Sub New(host As SolbeLia.Interfaces.Application.IApplicationHost)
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

    Dim userChoice = SolbeLia.Wpf.AutomateWorks.Api.UserChoice.Create() _
      .ForAutomateWorks() _
      .WithDefaultChoice()

    ' Passing the worker assembly name ties selection validation to this assembly rather than the
    ' main AutomateWorks one.
    SelectableObjectValidationManagerObject = New SelectionValidationManager(userChoice, AssemblyNameConstants.AutomateWorksWorker)
    ModelessDialogFactoryObject = New ModelessDialogFactory()
  End Sub

  Protected Overrides Async Function SendUsageAsync() As System.Threading.Tasks.Task
    Try
      Trace.TraceInformation("Sending usage data...", GetType(Library.Application.Application).Name)
      Dim usageSuccess = Await AutomateWorksWorker.UsageRecorder.SendUsageToServer()
      If usageSuccess Then
        Trace.TraceInformation("Sending usae data succeeded.", GetType(Library.Application.Application).Name)
      End If
    Catch e As Exception
      Trace.TraceError("Failed to send usage data: {0}", e.Message, GetType(Library.Application.Application).Name)
    End Try
  End Function

End Class
