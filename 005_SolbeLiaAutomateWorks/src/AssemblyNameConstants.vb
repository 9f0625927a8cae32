''' <summary>
''' Names of the assemblies that host the AutomateWorks applications.
''' </summary>
Friend NotInheritable Class AssemblyNameConstants

    Private Sub New()
    End Sub

    Public Const AutomateWorks As String = "SolbeLia.AutomateWorks.SolidWorksAddin"
    Public Const AutomateWorksWorker As String = "WorkerApplication"

End Class
