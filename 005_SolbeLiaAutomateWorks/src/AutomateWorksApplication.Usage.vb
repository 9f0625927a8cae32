Partial Public Class AutomateWorksApplication

    Private Const UsageRecorderRegistryKeyName As String = "Software\" & Application_NoLocalize.AutomateWorks_SubKey & "\" & Application_NoLocalize.AutomateWorks & "\UsageRecorder"

    ''' <summary>
    ''' Sets the usage recorder up (its settings under the product's registry key) and begins the
    ''' usage session; hostVersion is the CAD system's revision.
    ''' </summary>
    Public Shared Sub InitializeUsageProxy(entryPoint As String, version As Version, hostName As String, hostVersion As String)
        UsageProxy.AutomateWorks6.UsageRecorder.Initialize(UsageRecorderRegistryKeyName, New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(AutomateWorksApplication).Assembly))
        UsageProxy.AutomateWorks6.BeginSession(entryPoint, version, hostName, hostVersion)
    End Sub

    Public Shared Sub TerminateUsageProxy()
        UsageProxy.AutomateWorks6.EndSession()
    End Sub

End Class
