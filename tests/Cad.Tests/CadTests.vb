Imports System.IO
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports Xunit

Public Class ParameterEditTests

    ' Job 3: a parameter edited in two documents, one edit committed, the other rolled back.
    <Fact>
    Public Sub EditsAreWrittenOnCommitAndDiscardedOnRollback()
        Dim context As New FakeContext(DocumentContextType.FileSystem)
        Dim first = context.Add(Path.Combine("parts", "first.sldprt"))
        Dim second = context.Add(Path.Combine("parts", "second.sldprt"))
        first.Values("Description@CustomProperties") = "Bracket"
        second.Values("Description@CustomProperties") = "Plate"

        Dim p1 = first.Parameter("Description@CustomProperties")
        Dim p2 = second.Parameter("Description@CustomProperties")
        p1.Value = "Bracket, welded"
        p2.Value = "Plate, bent"

        Assert.Same(p1, first.Parameter("Description@CustomProperties"))
        Assert.Equal(ParameterValueState.ChangedByUser, CType(p1, IParameterCommit).State)
        Assert.Equal("Bracket", first.Values("Description@CustomProperties"))

        CType(p1, IParameterCommit).Commit()
        CType(p2, IParameterCommit).Rollback()

        Assert.Equal("Bracket, welded", first.Values("Description@CustomProperties"))
        Assert.Equal("Plate", second.Values("Description@CustomProperties"))
        Assert.Equal("Plate", p2.Value)
        Assert.Equal(ParameterValueState.UpToDate, CType(p1, IParameterCommit).State)
        Assert.Equal(ParameterValueState.UpToDate, CType(p2, IParameterCommit).State)
    End Sub

    <Fact>
    Public Sub FailedCommitMarksTheParameterInvalidAndKeepsTheEdit()
        Dim context As New FakeContext(DocumentContextType.FileSystem)
        Dim doc = context.Add(Path.Combine("parts", "locked.sldprt"))
        doc.Values("Description@CustomProperties") = "Bracket"
        Dim p = doc.Parameter("Description@CustomProperties")
        p.Value = "Bracket, welded"
        doc.FailWrites = True

        CType(p, IParameterCommit).Commit()

        Assert.Equal(ParameterValueState.Invalid, CType(p, IParameterCommit).State)
        Assert.IsType(Of IOException)(CType(p, IParameterCommit).Exception)
        Assert.Equal("Bracket, welded", p.Value)
        Assert.Equal("Bracket", doc.Values("Description@CustomProperties"))
    End Sub

    <Fact>
    Public Sub LegacyYesMarksTheDocumentConfigurationSpecific()
        Dim context As New FakeContext(DocumentContextType.FileSystem)
        Dim doc = context.Add(Path.Combine("parts", "legacy.sldprt"))
        doc.Values("CW_ConfigSpecific@CustomProperties") = "YES"

        Assert.Equal(ConfigurationSpecificity.Specific, doc.ConfigurationSpecificity)
    End Sub

    <Fact>
    Public Sub AttributeOptionsSavedWithoutNamespaceGiveTheStoredBehavior()
        Dim context As New FakeContext(DocumentContextType.FileSystem)
        Dim doc = context.Add(Path.Combine("parts", "v41.sldprt"))
        doc.Values("Options@Attributes") = "<Options><Option Name=""Configuration"" Value=""Specific""/></Options>"

        Assert.Equal(ConfigurationSpecificity.Specific, doc.ConfigurationSpecificity)
    End Sub
End Class

Public Class DocumentContextServiceTests

    <Fact>
    Public Sub DocumentsComeAsProxiesFromTheContextThatHoldsThem()
        Dim service As New DocumentContextService()
        Dim files As New FakeContext(DocumentContextType.FileSystem)
        Dim cad As New FakeContext(DocumentContextType.CadSession)
        Dim model = cad.Add(Path.Combine("parts", "model.sldasm"))
        cad.ActivePath = model.FullPath
        service.AddContext(files)
        Dim changedTo As String = Nothing
        AddHandler service.ActiveDocumentChanged, Sub(s, e) changedTo = service.ActiveDocumentPath

        service.AddContext(cad)

        Assert.Equal(model.FullPath, changedTo)
        Dim proxy = Assert.IsType(Of DocumentProxy)(service.GetDocument(model.FullPath))
        Assert.Same(model, proxy.WrappedDocument)
        Assert.Equal("model.sldasm", proxy.FileName)
        Assert.Null(service.GetDocument(Path.Combine("parts", "missing.sldprt")))
        Assert.Same(cad, service.GetContext(DocumentContextType.CadSession))
    End Sub

    <Fact>
    Public Sub AProxyGoesOnWithTheFileWhenItsCadDocumentCloses()
        Dim service As New DocumentContextService()
        Dim files As New FakeContext(DocumentContextType.FileSystem)
        Dim cad As New FakeContext(DocumentContextType.CadSession)
        Dim onDisk = files.Add(Path.Combine("parts", "model.sldprt"))
        Dim open = cad.Add(onDisk.FullPath)
        service.AddContext(files)
        service.AddContext(cad)
        Dim proxy = DirectCast(service.GetDocument(open.FullPath), DocumentProxy)
        Assert.Same(open, proxy.WrappedDocument)

        open.Close()

        Assert.Same(onDisk, proxy.WrappedDocument)
    End Sub
End Class

Public Class MassPropertiesTests

    <Fact>
    Public Sub ValuesAreConvertedToTheDocumentUnits()
        Assert.Equal(2000.0, MassProperties.GetMassInDocumentUnit(2, MassUnit.Gram), 6)
        Assert.Equal(9.842525, MassProperties.GetLenthInDocumentUnit(0.25, LengthUnit.Inch), 6)
        Assert.Equal(2.0, MassProperties.GetVolumeInDocumentUnit(0.002, VolumeUnit.Liters), 6)
        Assert.Throws(Of ArgumentException)(Function() MassProperties.GetLenthInDocumentUnit(1, LengthUnit.FootInches))
    End Sub

    <Fact>
    Public Sub AreasAndVolumesInMilsAndMicroinchesArePowersOfTheLength()
        Assert.Equal(1550003100.0, New MassProperties(1, 1, 1, MassUnit.Kilogram, LengthUnit.Mil, VolumeUnit.Meters3).SurfaceAreaInDocumentUnit, 1.0)
        Assert.Equal(1.5500031E+15, MassProperties.GetAreaInDocumentUnit(1, LengthUnit.MicroInch), 1.0)
        Assert.Equal(6.10237440947323E+22, MassProperties.GetVolumeInDocumentUnit(1, VolumeUnit.Microinches3), 1.0E+8)
    End Sub
End Class

Public Class ProcessorBaseTests

    Private Class FailingProcessor
        Inherits ProcessorBase
        Protected Overrides Sub StartProcess()
            Throw New IOException("disk full")
        End Sub
    End Class

    ' A run that fails on the worker reports its error with Terminated.
    <Fact>
    Public Sub TerminatedCarriesTheErrorOfAFailedRun()
        Dim processor As New FailingProcessor()
        Dim done As New Threading.ManualResetEventSlim()
        Dim result As ComponentModel.AsyncCompletedEventArgs = Nothing
        AddHandler processor.Terminated, Sub(s, e)
                                             result = TryCast(e, ComponentModel.AsyncCompletedEventArgs)
                                             done.Set()
                                         End Sub
        processor.Start()

        Assert.True(done.Wait(10000))
        Assert.IsType(Of IOException)(result?.Error)
    End Sub
End Class
