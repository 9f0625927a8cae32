Imports System.IO
Imports System.Threading
Imports SolbeLia.ObveVik
Imports Xunit

Namespace J3

    ''' <summary>
    ''' Running a workflow of the profile (job 10) through Application.ExecuteWorkflowActivity, as
    ''' AutomateWorks' RunWorkflow command does. The workflow is WF4, which Mono lacks: the tests
    ''' cover the way up to loading and running it.
    ''' </summary>
    Public Class WorkflowTests

        Private Shared Function IsWorkflowFoundationMissing(ex As Exception) As Boolean
            Return TypeOf ex Is FileNotFoundException AndAlso ex.Message.Contains("System.Activities")
        End Function

        ' Job 10: the workflow runs in a document manager mode, which is activated first; then the
        ' workflow is read from the profile and run (under Mono, where WF4 is missing, the read fails).
        <Fact>
        Public Sub ExecuteWorkflowActivity_ActivatesADocumentManagerModeAndRunsTheProfilesWorkflow()
            Dim app = TestHost.Start("J3.cwpx")

            Dim succeeded As Boolean
            Dim failure = Record.Exception(Sub() succeeded = app.ExecuteWorkflowActivity(CancellationToken.None, "Stamp", New Dictionary(Of String, Object)))

            Assert.IsAssignableFrom(Of DocumentManagerMode)(app.ActiveMode)
            If failure Is Nothing Then
                Assert.True(succeeded)
            Else
                Assert.True(IsWorkflowFoundationMissing(failure), failure.ToString())
            End If
        End Sub

        ' A workflow the profile does not have is reported and nothing is run: no mode is activated.
        <Fact>
        Public Sub ExecuteWorkflowActivity_ReportsAWorkflowTheProfileDoesNotHave()
            Dim app = TestHost.Start("J3.cwpx")

            Assert.False(app.ExecuteWorkflowActivity(CancellationToken.None, "Missing", Nothing))

            Assert.Null(app.ActiveMode)
            Assert.Equal({"Activity Missing not found in profile configuration."}, DirectCast(app.Host, TestHost).Errors)
        End Sub

    End Class

End Namespace
