Imports System.IO
Imports SolbeLia.ObveVik
Imports Xunit

' The copy mode is driven as its screen drives it once activated (the "Copy" sequencer reaches it
' through Application.ActivateMode, behind the licence, which the stand-ins refuse): activation
' reads the model tree and proposes names, the user edits them, the copy command copies.
<Collection("ServiceLocator")>
Public Class CopyModeTests

    Friend Shared Function CreateApplication() As SolbeLia.ObveVik.Application
        Dim host As New ObveVikCommandLine.ConsoleHost()
        host.Application = New SolbeLia.ObveVik.Application(host)
        Return host.Application
    End Function

    ''' <summary>Activates copy mode on the tree of files, reads it and answers the screen's presenter.</summary>
    Private Shared Function Read(files As ModelFiles, target As String) As CopyModePresenter
        Dim mode As New CopyMode(CreateApplication()) With {.RootDocumentPath = files.WriteAssembly(), .TargetDirectoryName = target}
        Assert.Null(ModelFiles.RunToEnd(mode, Sub() mode.Activate(New Object() {})))
        Return DirectCast(mode.Presenter, CopyModePresenter)
    End Function

    Private Shared Function Copy(presenter As CopyModePresenter) As Exception
        Return ModelFiles.RunToEnd(presenter.Mode, Sub() CType(presenter.CopyCommand, Windows.Input.ICommand).Execute(Nothing))
    End Function

    Private Shared Function ComponentPath(file As String) As String
        Return XElement.Load(file).Descendants("Component").First().@path
    End Function

    ' Job 4: copy a model tree (suppressed components left out) to new names in a new folder; the
    ' copied assembly points at the copied part, the original is untouched.
    <Fact>
    Public Sub CopyMode_CopiesTheTreeToNewNamesInTheTargetFolderAndRedirectsTheReferences()
        Using files As New ModelFiles()
            Dim target = Path.Combine(files.Folder, "copies")
            Dim presenter = Read(files, target)
            Assert.Equal({"main.sldasm", "frame.sldprt"}, presenter.Documents.Select(Function(d) d.NewFileName))
            Assert.All(presenter.Documents, Sub(d) Assert.Equal(target & Path.DirectorySeparatorChar, d.NewDirectoryName))

            For Each document In presenter.Documents
                document.NewFileName = "P100-" & document.OriginalFileName
            Next
            Assert.Null(Copy(presenter))

            Assert.Equal({"P100-frame.sldprt", "P100-main.sldasm"}, Directory.GetFiles(target).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
            Assert.Equal(Path.Combine(target, "P100-frame.sldprt"), ComponentPath(Path.Combine(target, "P100-main.sldasm")))
            Assert.Equal(Path.Combine(files.Folder, "frame.sldprt"), ComponentPath(Path.Combine(files.Folder, "main.sldasm")))
        End Using
    End Sub

    ' A document the user unchecks is not copied, and the copies keep pointing at the original.
    <Fact>
    Public Sub CopyMode_LeavesAnUncheckedPartOutAndTheCopiedAssemblyKeepsItsOriginal()
        Using files As New ModelFiles()
            Dim target = Path.Combine(files.Folder, "copies")
            Dim presenter = Read(files, target)
            presenter.Documents.Single(Function(d) d.OriginalFileName = "frame.sldprt").IsChecked = False

            Assert.Null(Copy(presenter))

            Assert.Equal({Path.Combine(target, "main.sldasm")}, Directory.GetFiles(target))
            Assert.Equal(Path.Combine(files.Folder, "frame.sldprt"), ComponentPath(Path.Combine(target, "main.sldasm")))
        End Using
    End Sub

    ' Without a target folder the proposed names are invalid: the documents carry the error and the
    ' copy command copies nothing.
    <Fact>
    Public Sub CopyMode_RefusesToCopyWhileTheNewNamesHaveErrors()
        Using files As New ModelFiles()
            Dim presenter = Read(files, Nothing)
            Assert.True(presenter.HasErrors)
            Assert.All(presenter.Documents, Sub(d) Assert.Contains("Directory name is null or empty.", d.Errors))

            CType(presenter.CopyCommand, Windows.Input.ICommand).Execute(Nothing)

            Assert.False(presenter.Mode.IsWorking)
            Assert.Equal(3, Directory.GetFiles(files.Folder).Length)
        End Using
    End Sub

    ' Cancel pressed while nothing runs does not carry over: the next copy is kept, not deleted again.
    <Fact>
    Public Sub CopyMode_CancelWhileIdleLeavesTheNextCopyInPlace()
        Using files As New ModelFiles()
            Dim target = Path.Combine(files.Folder, "copies")
            Dim presenter = Read(files, target)
            CType(presenter.CancelCommand, Windows.Input.ICommand).Execute(Nothing)

            Assert.Null(Copy(presenter))

            Assert.Equal({"frame.sldprt", "main.sldasm"}, Directory.GetFiles(target).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        End Using
    End Sub

    ' A drawing beside the model that only resolving its path finds is stored as resolved.
    <Fact>
    Public Sub Reader_KeepsADrawingFoundByResolvingItsPath()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ObveVikCopy" & Guid.NewGuid().ToString("N"))).FullName
        Dim drawingPath = Path.Combine(folder, "main.slddrw")
        File.WriteAllText(drawingPath, String.Empty)
        Dim context As New ModelContext
        context.Add(Path.Combine(folder, "main.sldasm"))
        Dim drawing = context.AddMoved(drawingPath)
        context.Register()
        Dim documents As New DocumentDictionary
        Dim reader As New CopyModeAutomation.DocumentReader(documents) With {.RootDocumentPath = Path.Combine(folder, "main.sldasm"),
                                                                              .FindDrawingsInDocumentFolder = True}
        Dim [error] As Exception = Nothing
        reader.Subscribe(Sub(f) Return, Sub(e) [error] = e)
        reader.Start(False)

        Assert.Null([error])
        Assert.Same(drawing, documents("main.slddrw"))
    End Sub

End Class
