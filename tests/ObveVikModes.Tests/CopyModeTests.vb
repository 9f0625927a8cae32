Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.CopyModeAutomation
Imports Xunit

' CopyMode and ExportMode themselves derive from the task-pane Mode, whose members carry WPF types
' (ResourceDictionary, UIElement): Mono cannot load them, so the copy run is joined, not run, from
' the mode on. These tests drive the worker the mode starts first: the reader of the model tree.
<Collection("ServiceLocator")>
Public Class CopyModeTests

    Private Shared Function ReadTree(includeSuppressed As Boolean) As List(Of IFeed)
        Dim context As New ModelContext
        Dim main = context.Add("/models/main.sldasm")
        main.AddComponent(context.Add("/models/frame.sldprt"))
        main.AddComponent(context.Add("/models/cover.sldprt"), suppressed:=True)
        context.Register()

        Dim documents As New DocumentDictionary
        Dim reader As New DocumentReader(documents) With {.RootDocumentPath = main.FullPath,
                                                          .IncludeSuppressedComponents = includeSuppressed}
        Dim feeds As New List(Of IFeed)
        Dim [error] As Exception = Nothing
        reader.Subscribe(Sub(f) feeds.Add(f), Sub(e) [error] = e)
        reader.Start(False)
        Assert.Null([error])
        Return feeds
    End Function

    ' Job 4: copy mode reads the model tree it copies: the root, its components and their links.
    <Fact>
    Public Sub Reader_FeedsTheRootItsComponentsAndTheirLinksAndSkipsSuppressedOnes()
        Dim feeds = ReadTree(includeSuppressed:=False)

        Assert.Equal({"main.sldasm", "frame.sldprt"}, feeds.OfType(Of DocumentFeed).Select(Function(f) f.Document.FileName.ToLower))
        Dim link = feeds.OfType(Of DocumentReferenceFeed).Single()
        Assert.Equal("main.sldasm", link.ParentDocument.FileName.ToLower)
        Assert.Equal("frame.sldprt", link.ChildDocument.FileName.ToLower)
    End Sub

    ' The sequencer's -IncludeSuppressedComponents True: suppressed components are copied too.
    <Fact>
    Public Sub Reader_IncludesSuppressedComponentsWhenAsked()
        Dim feeds = ReadTree(includeSuppressed:=True)

        Assert.Equal(3, feeds.OfType(Of DocumentFeed).Count)
        Assert.True(feeds.OfType(Of DocumentReferenceFeed).Single(Function(f) f.ChildDocument.FileName.ToLower = "cover.sldprt").IsSuppressed)
    End Sub

End Class
