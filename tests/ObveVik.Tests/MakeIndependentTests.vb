Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik
Imports Xunit

Public Class MakeIndependentTests

    ' Make independent works on the components selected in the active assembly: activated with no document open in
    ' SOLIDWORKS, the mode's run stops at once and reports why in its batch list.
    <Fact>
    Public Sub MakeIndependentStopsWithoutAnActiveDocument()
        Dim host = DocumentJobsHost.WithProfile()
        Dim section = host.Application.Profile.Root.FindChildren(Of MakeIndependentModeSection)().Single()

        host.Application.ActivateMode(New ApplicationModeDescriptor(host.Application, GetType(MakeIndependentMode)), New Object() {section})
        host.Application.RunPendingTasks()

        Dim presenter = DirectCast(host.Application.ActiveMode.Presenter, MakeIndependentModePresenter)
        Dim failed = presenter.BatchProcessPresenter.Items.Single()
        Assert.Equal(BatchProcessStepStatus.Failed, failed.Status)
        Assert.Equal("No active document.", DirectCast(failed.Step, DummyBatchProcessStep).Message)
    End Sub

End Class
