Imports System.IO
Imports SolbeLia.Interfaces
Imports SolbeLia.SolidWorks.Services
Imports SolidWorks.Interop.sldworks
Imports Xunit

Public Class TrackingTests

    Private Shared Function NewFile(name As String, content As String) As String
        Dim folder = Path.Combine(Path.GetTempPath(), "sws-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim file = Path.Combine(folder, name)
        IO.File.WriteAllText(file, content)
        Return file
    End Function

    ' The active document is followed while events are held back (RaiseEvents starts False): no notification is sent.
    ' Turning them on sends the held-back change through the WPF dispatcher, which does not run under Mono.
    <Fact>
    Public Sub ActiveDocumentIsFollowedWhileEventsAreHeldBack()
        Dim first = NewFile("First.SLDPRT", String.Empty)
        Dim second = NewFile("Second.SLDPRT", String.Empty)
        Dim sw As New SldWorks()
        Using service As New ActiveDocumentService(sw)
            Dim changes = 0
            AddHandler DirectCast(service, IActiveDocumentService).ActiveDocumentChanged, Sub(s, e) changes += 1
            Dim operations As New DocumentOperationService(sw)
            operations.OpenDocumentResolved(first)
            operations.OpenDocumentResolved(second)
            Assert.Equal(second, service.ActiveDocumentName, ignoreCase:=True)

            service.ActivateDocument(first)
            Assert.Equal(first, service.ActiveDocumentName, ignoreCase:=True)
            Assert.Equal(0, changes)
        End Using
    End Sub

    ' Selecting a cut-list item of the active part lists it with its folder; clearing the selection empties the list.
    <Fact>
    Public Sub SelectedCutListItemIsDescribed()
        Dim part = NewFile("Frame.SLDPRT",
            "<StandInDocument type=""1""><Feature name=""Cut list(1)"" type=""SolidBodyFolder""><Feature name=""Pipe 1"" type=""SubWeldFolder"" /></Feature></StandInDocument>")
        Dim sw As New SldWorks()
        Dim operations As New DocumentOperationService(sw)
        operations.OpenDocumentResolved(part)
        Using active As New ActiveDocumentService(sw)
            Using provider As New SolidWorksSelectionProvider(active)
                Dim selections As ISelectionProvider = provider
                selections.Selections = New SelectionInfoCollection()
                selections.IsEnabled = True

                Dim model = sw.GetOpenDocument(part)
                DirectCast(DirectCast(model, PartDoc).FeatureByName("Pipe 1"), Feature).Select2(False, 0)

                Assert.Equal(1, selections.SelectionCount)
                Dim selection = selections.Selections(0)
                Assert.Equal(SelectionType.CutListItem, selection.Type)
                Assert.Equal("Pipe 1", selection.Name)
                Assert.Equal("Cut list(1)", selection.ParentFeatureName)
                Assert.Equal(part, selection.DocumentFileName, ignoreCase:=True)

                model.ClearSelection2(True)
                Assert.Equal(0, selections.SelectionCount)
            End Using
        End Using
    End Sub

End Class
