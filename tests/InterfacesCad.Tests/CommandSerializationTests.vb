Imports System.IO
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Cad
Imports Xunit

Public Class CommandSerializationTests

    <Fact>
    Public Sub JobStepsSurviveDataContractRoundTrip()
        Dim open As New OpenDocumentCommand With {.FileName = "Bracket.sldprt", .FileNamePrefix = "N_", .Index = 1, .StopOnError = True}
        Dim setProperty As New SetCustomPropertyCommand With {.SelectionName = "Weight@@Bracket-1", .PropertyValue = "12", .Index = 2}
        Dim steps As New List(Of Command) From {open, setProperty}

        Dim serializer As New DataContractSerializer(GetType(List(Of Command)))
        Dim copy As List(Of Command)
        Using stream As New MemoryStream
            serializer.WriteObject(stream, steps)
            stream.Position = 0
            copy = DirectCast(serializer.ReadObject(stream), List(Of Command))
        End Using

        Dim openCopy = Assert.IsType(Of OpenDocumentCommand)(copy(0))
        Assert.Equal(open.Id, openCopy.Id)
        Assert.True(openCopy.StopOnError)
        Assert.Equal("N_Bracket.sldprt", openCopy.EffectiveFileName)
        Dim setCopy = Assert.IsType(Of SetCustomPropertyCommand)(copy(1))
        Assert.Equal(2, setCopy.Index)
        Assert.Equal("Weight@@Bracket-1", setCopy.ObjectName)
        Assert.Equal("12", setCopy.Value)
    End Sub

    ''' <summary>
    ''' Every concrete step type, with the workbook row it came from, survives the data-contract round trip that saving
    ''' a configurator's steps and the engine's channel to the add-in use.
    ''' </summary>
    <Fact>
    Public Sub EveryStepTypeSurvivesDataContractRoundTrip()
        Dim types = GetType(Command).Assembly.GetTypes().Where(Function(t) GetType(Command).IsAssignableFrom(t) AndAlso Not t.IsAbstract).ToList()
        Dim steps = types.Select(Function(t) DirectCast(Activator.CreateInstance(t, nonPublic:=True), Command)).ToList()
        steps(0).SourceInfo = New ExcelCommandSourceInfo With {.WorkbookName = "Config.xlsx", .WorksheetName = "SolidWorks"}

        Dim serializer As New DataContractSerializer(GetType(List(Of Command)))
        Dim copy As List(Of Command)
        Using stream As New MemoryStream
            serializer.WriteObject(stream, steps)
            stream.Position = 0
            copy = DirectCast(serializer.ReadObject(stream), List(Of Command))
        End Using

        Assert.True(types.Count > 100)
        Assert.Equal(types, copy.Select(Function(c) c.GetType()))
        Assert.Equal(steps.Select(Function(c) c.Id), copy.Select(Function(c) c.Id))
        Assert.Equal("Config.xlsx", Assert.IsType(Of ExcelCommandSourceInfo)(copy(0).SourceInfo).WorkbookName)
    End Sub

End Class
