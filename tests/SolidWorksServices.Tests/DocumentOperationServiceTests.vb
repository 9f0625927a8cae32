Imports System.IO
Imports SolbeLia.Interfaces
Imports SolbeLia.SolidWorks.Services
Imports SolidWorks.Interop.sldworks
Imports Xunit

Public Class DocumentOperationServiceTests

    Private Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "sws-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared Function NewFile(folder As String, name As String) As String
        Dim file = Path.Combine(folder, name)
        IO.File.WriteAllText(file, String.Empty)
        Return file
    End Function

    Private Shared Function PropertyValue(model As ModelDoc2, configuration As String, name As String) As String
        Dim value As String = Nothing
        Dim resolved As String = Nothing
        If Not model.Extension.CustomPropertyManager(configuration).Get3(name, False, value, resolved) Then Return Nothing
        Return value
    End Function

    ' Open a part, write a property, save and close it; the property is in the file when it opens again.
    <Fact>
    Public Sub OpenSetPropertySaveAndReopen()
        Dim part = NewFile(NewFolder(), "Bracket.SLDPRT")
        Dim sw As New SldWorks()
        Dim service As New DocumentOperationService(sw)
        Dim document As New DocumentInfo(part, DocumentType.Part, String.Empty)

        Assert.True(service.CanOpenDocument(document))
        Assert.True(service.OpenDocument(document))
        Assert.True(service.IsOpenDocument(part))
        service.SetModelParameterValue(document, "PartNo", "4711", False)
        Assert.True(service.SaveDocument(document))
        service.CloseDocument(document, False)
        Assert.False(service.IsOpenDocument(part))

        Assert.True(service.OpenDocumentResolved(part))
        Assert.Equal("4711", PropertyValue(sw.GetOpenDocument(part), "", "PartNo"))
    End Sub

    ' A missing file is an error for OpenDocument, not a False result.
    <Fact>
    Public Sub OpeningAMissingFileThrows()
        Dim service As New DocumentOperationService(New SldWorks())
        Dim document As New DocumentInfo(Path.Combine(NewFolder(), "Missing.SLDPRT"), DocumentType.Part, String.Empty)
        Assert.False(service.CanOpenDocument(document))
        Assert.Throws(Of FileNotFoundException)(Function() service.OpenDocument(document))
    End Sub

    ' clearConfigValues drops a configuration's own value of the property (any case), so the file value shows.
    <Fact>
    Public Sub SettingAPropertyCanClearConfigurationValues()
        Dim part = NewFile(NewFolder(), "Plate.SLDPRT")
        Dim sw As New SldWorks()
        Dim service As New DocumentOperationService(sw)
        service.OpenDocumentResolved(part)
        Dim model = sw.GetOpenDocument(part)
        model.Extension.CustomPropertyManager("Default").Add2("partno", 30, "old")

        service.SetModelParameterValue2(part, "PartNo", "new", True)

        Assert.Null(PropertyValue(model, "Default", "partno"))
        Assert.Equal("new", PropertyValue(model, "", "PartNo"))
    End Sub

    ' Copy a part, point the assembly at the copy, rebuild and save: the saved assembly names the copy.
    <Fact>
    Public Sub CopyAndReplaceReference()
        Dim folder = NewFolder()
        Dim part = NewFile(folder, "Shaft.SLDPRT")
        Dim assembly = NewFile(folder, "Drive.SLDASM")
        Dim copy = Path.Combine(folder, "Shaft-2.SLDPRT")
        Dim sw As New SldWorks()
        Dim service As New DocumentOperationService(sw)
        service.OpenDocumentResolved(assembly)
        DirectCast(sw.GetOpenDocument(assembly), AssemblyDoc).AddComponent5(part, 0, "", False, "", 0, 0, 0)
        Assert.True(service.SaveDocument2(assembly))
        service.CloseDocument2(assembly, False)

        Dim partInfo As New DocumentInfo(part, DocumentType.Part, String.Empty)
        Assert.True(service.CopyDocument(partInfo, copy))
        Dim assemblyInfo As New DocumentInfo(assembly, DocumentType.Assembly, String.Empty)
        Assert.True(service.ReplaceReferencedDocument(assemblyInfo, part, copy))

        service.OpenDocumentResolved(assembly)
        Assert.True(service.Rebuild2(assembly, True))
        Dim component = DirectCast(DirectCast(sw.GetOpenDocument(assembly), AssemblyDoc).GetComponents(True), Object())(0)
        Assert.Equal(copy, DirectCast(component, Component2).GetPathName(), ignoreCase:=True)
    End Sub

    ' The silent resave of a closed document writes it and leaves it closed.
    <Fact>
    Public Sub OfflineResaveWritesAndClosesTheDocument()
        Dim part = NewFile(NewFolder(), "Cover.SLDPRT")
        Dim service As New DocumentOperationService(New SldWorks())

        service.DoOfflineMagic(part)

        Assert.False(service.IsOpenDocument(part))
        Assert.Contains("StandInDocument", IO.File.ReadAllText(part))
    End Sub

    ' The stand-in has no macro engine: a macro run reports failure.
    <Fact>
    Public Sub RunningAMacroReportsTheHostsResult()
        Dim macro = NewFile(NewFolder(), "Export.swp")
        Dim service As New DocumentOperationService(New SldWorks())
        Assert.True(service.CanRunMacro(macro, "Module1", "Main"))
        Assert.False(service.RunMacro(macro, "Module1", "Main"))
    End Sub

    ' Edit-rebuild is offered for any document; one that is not open reports failure.
    <Fact>
    Public Sub EditRebuildingADocumentThatIsNotOpenReportsFailure()
        Dim document As New DocumentInfo(NewFile(NewFolder(), "Closed.SLDPRT"), DocumentType.Part, String.Empty)
        Dim service As New DocumentOperationService(New SldWorks())
        Assert.True(service.CanEditRebuildDocument(document))
        Assert.False(service.EditRebuildDocument(document))
    End Sub

End Class
