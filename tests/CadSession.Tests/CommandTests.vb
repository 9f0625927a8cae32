Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.SolidWorks.CadSession
Imports SolidWorks.Interop.sldworks
Imports Xunit

Public Class CommandTests

    Private Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "cad-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Private Shared Function NewFile(folder As String, name As String) As String
        Dim file = Path.Combine(folder, name)
        IO.File.WriteAllText(file, String.Empty)
        Return file
    End Function

    Private Shared Function NewSession(sw As SldWorks) As DocumentContext
        Dim service As New SolbeLia.Cad.DocumentContextService()
        Dim context As New DocumentContext(sw, service)
        service.AddContext(context)
        Return context
    End Function

    Private Shared Sub Run(context As DocumentContext, command As Command)
        Using implementation = context.CreateCommand(command)
            implementation.Execute(CancellationToken.None)
        End Using
    End Sub

    ' Open a part, write a custom property, read it back and save the part under a new name.
    <Fact>
    Public Sub OpenWriteReadAndSaveAs()
        Dim folder = NewFolder()
        Dim part = NewFile(folder, "Bracket.SLDPRT")
        Dim copy = Path.Combine(folder, "Bracket-2.SLDPRT")
        Dim session = NewSession(New SldWorks())

        Run(session, New OpenDocumentCommand(part))
        Run(session, New SetCustomPropertyCommand With {.PropertyName = "PartNo", .PropertyValue = "4711"})
        Dim read As New ReadCustomPropertyCommand With {.SelectionName = String.Empty, .PropertyName = "PartNo"}
        Run(session, read)
        Run(session, New SaveDocumentAsCommand(copy))

        Assert.Equal("4711", read.PropertyValue)
        Assert.Contains("4711", File.ReadAllText(copy))
    End Sub

    ' A component's property is read from the component the prefixed name resolves to, where the set command wrote it.
    <Fact>
    Public Sub ReadAComponentPropertyThroughTheFileNamePrefix()
        Dim folder = NewFolder()
        Dim assembly = NewFile(folder, "Drive.SLDASM")
        Dim session = NewSession(New SldWorks())
        Run(session, New OpenDocumentCommand(assembly))
        Run(session, New InsertComponentCommand(NewFile(folder, "N_Shaft.SLDPRT"), "S1"))

        Run(session, New SetCustomPropertyCommand With {.SelectionName = "PartNo@@Shaft-1", .PropertyValue = "4711", .FileNamePrefix = "N_"})
        Dim read As New ReadCustomPropertyCommand With {.SelectionName = "PartNo@@Shaft-1", .FileNamePrefix = "N_"}
        Run(session, read)

        Assert.Equal("4711", read.PropertyValue)
    End Sub

    ' In an assembly: insert a component, suppress it, then replace it with another part.
    <Fact>
    Public Sub InsertSuppressAndReplaceAComponent()
        Dim folder = NewFolder()
        Dim shaft = NewFile(folder, "Shaft.SLDPRT")
        Dim longShaft = NewFile(folder, "LongShaft.SLDPRT")
        Dim assembly = NewFile(folder, "Drive.SLDASM")
        Dim sw As New SldWorks()
        Dim session = NewSession(sw)

        Run(session, New OpenDocumentCommand(assembly))
        Run(session, New InsertComponentCommand(shaft, "S1"))
        Dim component = DirectCast(DirectCast(DirectCast(sw.GetOpenDocument(assembly), AssemblyDoc).GetComponents(True), Object())(0), Component2)
        Run(session, New SuppressComponentCommand(component.Name2, True))
        Assert.True(component.IsSuppressed())

        Run(session, New SuppressComponentCommand(component.Name2, False))
        Run(session, New ReplaceComponentCommand With {.SelectionName = component.Name2, .NewComponentFileName = longShaft})

        Assert.Equal(longShaft, component.GetPathName(), ignoreCase:=True)
        Assert.Equal("S1", component.ComponentReference)
    End Sub

    ' Replacing all instances of a component whose file name holds a hyphen replaces that one, not another that starts alike.
    <Fact>
    Public Sub ReplaceAllInstancesOfAComponentWithAHyphenInItsName()
        Dim folder = NewFolder()
        Dim assembly = NewFile(folder, "Drive.SLDASM")
        Dim sideBar = NewFile(folder, "SideBar.SLDPRT")
        Dim longPlate = NewFile(folder, "LongPlate.SLDPRT")
        Dim sw As New SldWorks()
        Dim session = NewSession(sw)
        Run(session, New OpenDocumentCommand(assembly))
        Run(session, New InsertComponentCommand(sideBar, "B1"))
        Run(session, New InsertComponentCommand(NewFile(folder, "Side-Plate.SLDPRT"), "P1"))

        Run(session, New ReplaceAllComponentsCommand("Side-Plate-1@Drive", longPlate))

        Dim components = DirectCast(DirectCast(sw.GetOpenDocument(assembly), AssemblyDoc).GetComponents(True), Object()).Cast(Of Component2)()
        Assert.Equal({sideBar, longPlate}, components.Select(Function(c) c.GetPathName()))
    End Sub

    ' Give a component's part a material; running a macro reports the host's failure (the stand-in has no macro engine).
    <Fact>
    Public Sub SetMaterialAndRunAMacro()
        Dim folder = NewFolder()
        Dim plate = NewFile(folder, "Plate.SLDPRT")
        Dim assembly = NewFile(folder, "Frame.SLDASM")
        Dim macro = NewFile(folder, "Export.swp")
        Dim sw As New SldWorks()
        Dim session = NewSession(sw)
        Run(session, New OpenDocumentCommand(assembly))
        Run(session, New InsertComponentCommand(plate, "P1"))
        Dim component = DirectCast(DirectCast(DirectCast(sw.GetOpenDocument(assembly), AssemblyDoc).GetComponents(True), Object())(0), Component2)

        Run(session, New SetMaterialCommand(component.Name2, "SolidWorks Materials", "AISI 304"))

        Dim database As String = Nothing
        Assert.Equal("AISI 304", DirectCast(sw.GetOpenDocument(plate), PartDoc).GetMaterialPropertyName(database))
        Assert.Equal("SolidWorks Materials", database)
        Assert.Throws(Of RunningMacroFailedException)(Sub() Run(session, New RunSolidWorksMacroCommand(macro, "Module1.Main")))
    End Sub

    ' A delete command in selection-only mode on a drawing sheet selects the sheet and deletes nothing.
    <Fact>
    Public Sub DeletingASheetInSelectionOnlyModeOnlySelectsIt()
        Dim drawing = Path.Combine(NewFolder(), "Plate.SLDDRW")
        File.WriteAllText(drawing, <StandInDocument type="3"><Sheet name="Sheet1"/><Sheet name="Sheet2"/></StandInDocument>.ToString())
        Dim sw As New SldWorks()
        Dim session = NewSession(sw)
        Run(session, New OpenDocumentCommand(drawing))

        Run(session, New DeleteFeatureCommand("Sheet2") With {.DoSelectionOnly = True})

        Dim document = sw.GetOpenDocument(drawing)
        Assert.Equal({"Sheet1", "Sheet2"}, CType(DirectCast(document, DrawingDoc).GetSheetNames(), String()))
        Assert.Equal(19, DirectCast(document.SelectionManager, SelectionMgr).GetSelectedObjectType2(1))
    End Sub

    ' A length dimension reads in millimetres, and a value set in millimetres reads back the same.
    <Fact>
    Public Sub ReadAndSetALengthDimension()
        Dim plate = Path.Combine(NewFolder(), "Plate.SLDPRT")
        File.WriteAllText(plate, <StandInDocument type="1"><Dimension name="D1@Sketch1@Plate.Part" value="0.025"/></StandInDocument>.ToString())
        Dim session = NewSession(New SldWorks())
        Run(session, New OpenDocumentCommand(plate))

        Dim read As New ReadDimensionCommand("D1@Sketch1")
        Run(session, read)
        Assert.Equal(25.0, read.DimensionValue, 6)

        Run(session, New DimensionCommand With {.DimensionName = "D1@Sketch1", .DimensionValue = 40})
        Run(session, read)
        Assert.Equal(40.0, read.DimensionValue, 6)
    End Sub

    ' A save-as that can't write its file fails instead of reporting success.
    <Fact>
    Public Sub SaveAsThatCannotWriteFails()
        Dim folder = NewFolder()
        Dim part = NewFile(folder, "Bracket.SLDPRT")
        Dim target = Directory.CreateDirectory(Path.Combine(folder, "Bracket-2.SLDPRT")).FullName
        Dim session = NewSession(New SldWorks())
        Run(session, New OpenDocumentCommand(part))

        Assert.Throws(Of InvalidOperationException)(Sub() Run(session, New SaveDocumentAsCommand(target)))
    End Sub

    ' A cut-list item's properties are read from the item itself.
    <Fact>
    Public Sub ReadTheCustomPropertiesOfACutListItem()
        Dim frame = Path.Combine(NewFolder(), "Frame.SLDPRT")
        File.WriteAllText(frame, <StandInDocument type="1">
                                     <Feature name="Solid Bodies" type="SolidBodyFolder">
                                         <Feature name="Tube 40x40" type="CutListFolder">
                                             <Property name="LENGTH" type="30" value="600"/>
                                         </Feature>
                                     </Feature>
                                 </StandInDocument>.ToString())
        Dim session = NewSession(New SldWorks())
        Run(session, New OpenDocumentCommand(frame))

        Dim read As New ReadCustomPropertiesCommand("Tube 40x40") With {.TargetRangeName = "Properties"}
        Run(session, read)

        Assert.Equal({"LENGTH", "600"}, read.CustomProperties.Single())
    End Sub

    ' A part's density parameter reads the density the set-density command wrote, and a new value reaches the part.
    <Fact>
    Public Sub ReadAndWriteAPartsDensity()
        Dim plate = NewFile(NewFolder(), "Plate.SLDPRT")
        Dim sw As New SldWorks()
        Dim session = NewSession(sw)
        Run(session, New OpenDocumentCommand(plate))
        Run(session, New SetDensityCommand(String.Empty, 7850))

        Dim density = session.OpenDocument(plate).Read(CancellationToken.None).Parameter("Density@MaterialData")
        Assert.Equal(7850.0, density.Value)
        density.Value = 2700.0
        Assert.True(CType(density, SolbeLia.Cad.Parameter).Commit())

        Assert.Equal(2700.0, sw.GetOpenDocument(plate).GetUserPreferenceDoubleValue(7))
    End Sub

    ' Each BOM table of a drawing is reached in turn, also after the one before was disposed, and the kind All takes them too.
    <Fact>
    Public Sub EnumerateTheBomTablesOfADrawing()
        Dim folder = NewFolder()
        Dim assembly = NewFile(folder, "Frame.SLDASM")
        Dim template = NewFile(folder, "Parts.sldbomtbt")
        Dim drawing = Path.Combine(folder, "Frame.SLDDRW")
        File.WriteAllText(drawing, <StandInDocument type="3"><Sheet name="Sheet1"><View name="Drawing View1" model=<%= assembly %>/></Sheet></StandInDocument>.ToString())
        Dim session = NewSession(New SldWorks())
        Run(session, New OpenDocumentCommand(drawing))
        Run(session, New InsertBomCommand("Drawing View1") With {.BomTemplateFullPath = template})
        Run(session, New InsertBomCommand("Drawing View1") With {.BomTemplateFullPath = template})

        For Each kind In {TableAnnotationType.Bom, TableAnnotationType.All}
            Using tables = session.OpenDocument(drawing).CreateTableAnnotationEnumerator(kind)
                Assert.True(tables.MoveNext())
                tables.Current.Dispose()
                Assert.True(tables.MoveNext())
                tables.Current.Dispose()
                Assert.False(tables.MoveNext())
            End Using
        Next
    End Sub

    ' A command on a document that isn't there fails with the missing file's name.
    <Fact>
    Public Sub OpeningAMissingDocumentFails()
        Dim missing = Path.Combine(NewFolder(), "Missing.SLDPRT")
        Dim session = NewSession(New SldWorks())

        Dim failure = Assert.Throws(Of FileNotFoundException)(Sub() Run(session, New OpenDocumentCommand(missing)))

        Assert.Equal(missing, failure.FileName)
    End Sub

    ' Applying a display state with no document open fails as the other commands do.
    <Fact>
    Public Sub ApplyingADisplayStateWithNoDocumentOpenFails()
        Dim session = NewSession(New SldWorks())

        Assert.Throws(Of NoActiveDocumentException)(Sub() Run(session, New ApplyDisplayStateCommand("Display State-1")))
    End Sub

End Class
