Namespace ObveVikService

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
    Public Interface IWorkflowActivityServiceChannel
        Inherits IWorkflowActivityService, System.ServiceModel.IClientChannel
    End Interface

End Namespace
