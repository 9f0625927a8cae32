Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.ExportModeAutomation
Imports Xunit

' ExportMode itself is joined, not run, under Mono (see CopyModeTests): these tests drive the
' reader the mode starts when the "Export" sequencer runs it on a document.
<Collection("ServiceLocator")>
Public Class ExportModeTests

    ' Job 5: the export reads the root document and, recursively, the documents it references;
    ' a reference back to a document already read is reported but not walked again.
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
