Imports System.IO
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik
Imports SolidWorks.Interop.sldworks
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

    ' Save as with a new number: the command activates the profile's save-as mode on the active document, which has
    ' the host show SOLIDWORKS' save-as dialog; the name the add-in puts in it is built by the file name rule of the
    ' document's classification.
    <Fact>
    Public Sub SaveAsProposesTheNameOfTheProfilesRule()
        Dim part = Path.Combine(DocumentJobsHost.NewFolder(), "Bracket.SLDPRT")
        File.WriteAllText(part, <StandInDocument type="1">
                                    <Property name="Description" type="30" value="Bracket"/>
                                    <Property name="PartNo" type="30" value="100-002"/>
                                </StandInDocument>.ToString())
        Dim host = DocumentJobsHost.WithProfile("SaveAs.cwpx")
        Dim errors, warnings As Integer
        host.SolidWorks.OpenDoc6(part, 1, 0, "", errors, warnings)
        Dim dialogShown = False
        host.Application.ShowDocumentSaveAsDialog = Sub() dialogShown = True

        host.Application.ShowSaveDocumentAsDialogWithNewNumber(True)
        host.Application.RunPendingTasks()

        Assert.True(dialogShown)
        Assert.IsType(Of SaveAsMode)(host.Application.ActiveMode)
        Assert.Equal("100-002-Bracket.SLDPRT", host.Application.GenerateSaveAsFilename().FileName)
    End Sub

    ' An assembly Frame with one component Bracket-1 (part number 100-001), open in SOLIDWORKS with the component
    ' selected; make independent is then run on it.
    Private Shared Function MakeBracketIndependent(host As DocumentJobsHost, folder As String) As Component2
        Dim part = Path.Combine(folder, "Bracket.SLDPRT")
        File.WriteAllText(part, <StandInDocument type="1">
                                    <Property name="Description" type="30" value="Bracket"/>
                                    <Property name="PartNo" type="30" value="100-001"/>
                                </StandInDocument>.ToString())
        Dim assembly = Path.Combine(folder, "Frame.SLDASM")
        File.WriteAllText(assembly, <StandInDocument type="2">
                                        <Component path=<%= part %> configuration="Default" name="Bracket-1"/>
                                    </StandInDocument>.ToString())
        Dim errors, warnings As Integer
        Dim document = host.SolidWorks.OpenDoc6(assembly, 2, 0, "", errors, warnings)
        document.Extension.SelectByID2("Bracket-1@Frame", "COMPONENT", 0, 0, 0, False, 0, Nothing, 0)
        Dim section = host.Application.Profile.Root.FindChildren(Of MakeIndependentModeSection)().Single()

        host.Application.ActivateMode(New ApplicationModeDescriptor(host.Application, GetType(MakeIndependentMode)), New Object() {section})
        host.Application.RunPendingTasks()
        host.RunIdle()
        Return DirectCast(DirectCast(document, AssemblyDoc).GetComponents(True), Object()).Cast(Of Component2)().Single()
    End Function

    ' The components selected in the active assembly are saved as copies named by the mode's file name rule (part
    ' number - description, read from the component's document), and once SOLIDWORKS is idle the assembly's
    ' components are replaced by the copies.
    <Fact>
    Public Sub MakeTheSelectedComponentIndependent()
        Dim folder = DocumentJobsHost.NewFolder()

        Dim component = MakeBracketIndependent(DocumentJobsHost.WithProfile(), folder)

        Dim copy = Path.Combine(folder, "100-001-Bracket.SLDPRT")
        Assert.True(File.Exists(copy))
        Assert.Equal(copy, component.GetPathName())
    End Sub

    ' A file of the new name is never overwritten: that component is skipped with an error and keeps its document.
    <Fact>
    Public Sub MakeIndependentLeavesAnExistingFileOfTheNewName()
        Dim folder = DocumentJobsHost.NewFolder()
        File.WriteAllText(Path.Combine(folder, "100-001-Bracket.SLDPRT"), "taken")
        Dim host = DocumentJobsHost.WithProfile()

        Dim component = MakeBracketIndependent(host, folder)

        Assert.Equal("taken", File.ReadAllText(Path.Combine(folder, "100-001-Bracket.SLDPRT")))
        Assert.Equal(Path.Combine(folder, "Bracket.SLDPRT"), component.GetPathName())
        Dim presenter = DirectCast(host.Application.ActiveMode.Presenter, MakeIndependentModePresenter)
        Assert.Contains(presenter.BatchProcessPresenter.Items, Function(i) i.Status = BatchProcessStepStatus.Failed AndAlso
                            DirectCast(i.Step, DummyBatchProcessStep).Message = "Failed to save file: file 100-001-Bracket.SLDPRT already exists.")
    End Sub

End Class
