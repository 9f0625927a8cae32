Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.ExportModeAutomation
Imports Xunit

' The export mode is driven as activation drives it (the "Export" sequencer reaches it through
' Application.ActivateMode, behind the licence, which the stand-ins refuse).
<Collection("ServiceLocator")>
Public Class ExportModeTests

    ' Job 5: the export reads the root document, then hands on its task list. (It walks components
    ' through the document's Component features, which only the CAD session context gives; a
    ' Document Manager file has none, so the part is not reached here.)
    <Fact>
    Public Sub ExportMode_ReadsTheRootDocumentAndEndsWithItsTaskList()
        Using files As New ModelFiles()
            Dim mode As New ExportMode(CopyModeTests.CreateApplication()) With {.RootDocumentPath = files.WriteAssembly()}
            Dim feeds As New List(Of IFeed)

            Assert.Null(ModelFiles.RunToEnd(mode, Sub() mode.Activate(New Object() {}), feeds))

            Assert.Equal({">main.sldasm"}, feeds.OfType(Of DocumentReferenceFeed).Select(Function(f) If(f.ParentDocument?.FileName, "") & ">" & f.ChildDocument.FileName))
            Assert.Equal("Read document structure", Assert.IsType(Of TaskListFeed)(feeds.Last()).ToXml().Descendants("DocumentReader").Single().@Name)
        End Using
    End Sub

    <Fact>
    Public Sub ExportMode_FailsWithTheNameOfAMissingRootDocument()
        Using files As New ModelFiles()
            Dim missing = Path.Combine(files.Folder, "gone.sldasm")
            Dim mode As New ExportMode(CopyModeTests.CreateApplication()) With {.RootDocumentPath = missing}

            Dim failure = ModelFiles.RunToEnd(mode, Sub() mode.Activate(New Object() {}))

            Assert.Equal($"Failed to get document {missing}: file not found.", Assert.IsType(Of UserFriendlyException)(failure).Message)
        End Using
    End Sub

    ' The reader also follows references outside the components, recursively when asked; a reference
    ' back to a document already read is reported but not walked again.
    <Fact>
    Public Sub Reader_ReportsTheRootAndItsReferencedDocumentsOnceEachAcrossACycle()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ObveVikExport" & Guid.NewGuid().ToString("N"))).FullName
        Dim rootPath = Path.Combine(folder, "main.sldasm")
        File.WriteAllText(rootPath, String.Empty)
        Dim context As New ModelContext
        Dim main = context.Add(rootPath)
        Dim frame = context.Add(Path.Combine(folder, "frame.sldprt"))
        Dim bolt = context.Add(Path.Combine(folder, "bolt.sldprt"))
        main.References.Add(frame.FullPath)
        frame.References.Add(bolt.FullPath)
        bolt.References.Add(main.FullPath)
        context.Register()

        Dim reader As New DocumentReader(New DocumentDictionary) With {.RootDocumentPath = rootPath,
                                                                       .ReadReferencedDocuments = True,
                                                                       .RecurseReferencedDocuments = True}
        Dim links As New List(Of String)
        Dim [error] As Exception = Nothing
        reader.Subscribe(Sub(f As IFeed)
                             Dim link = TryCast(f, DocumentReferenceFeed)
                             If link IsNot Nothing Then links.Add(If(link.ParentDocument?.FileName, "") & ">" & link.ChildDocument.FileName)
                         End Sub, Sub(e) [error] = e)
        reader.Start(False)

        Assert.Null([error])
        Assert.Equal({">main.sldasm", "main.sldasm>frame.sldprt", "frame.sldprt>bolt.sldprt", "bolt.sldprt>main.sldasm"}, links)
    End Sub

End Class
