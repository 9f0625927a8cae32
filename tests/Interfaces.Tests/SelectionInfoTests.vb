Imports SolbeLia.Interfaces
Imports Xunit

Public Class SelectionInfoTests

    <Fact>
    Public Sub SelectionsRoundTripThroughXml()
        Dim selections As New SelectionInfoCollection
        selections.Add(New SelectionInfoBase(SelectionType.Parameter, "frame.sldasm", "bracket.sldprt", "Boss-Extrude1", "D1", "17", "Default"))
        selections.Add(New SelectionInfoBase(SelectionType.Document, "frame.sldasm", Nothing, Nothing, Nothing, Nothing, Nothing))

        Dim parent As New XElement("Item", selections.ToXml())
        Dim read As SelectionInfoCollection = SelectionInfoCollection.FromXml(parent)

        Assert.Equal(selections.ToArray(), read.ToArray())
        Dim first = DirectCast(read(0), SelectionInfoBase)
        Assert.Equal("bracket.sldprt", first.ComponentFileName)
        Assert.Equal("Boss-Extrude1", first.ParentFeatureName)
        Assert.Equal("D1 (Default)", first.ToString())
        Assert.Equal(String.Empty, read(1).ReferencedConfiguration)
    End Sub

    <Fact>
    Public Sub KeyNamesConfigurationAndComponentExceptForCutListItems()
        Dim component As New SelectionInfoBase(SelectionType.Component, "frame.sldasm", "bracket.sldprt", Nothing, "bracket-1", Nothing, "Default")
        Dim document As New SelectionInfoBase(SelectionType.Document, "frame.sldasm", Nothing, Nothing, "frame", Nothing, Nothing)
        Dim cutListItem As New SelectionInfoBase(SelectionType.CutListItem, "frame.sldprt", Nothing, Nothing, "Cut-List-Item1", Nothing, "Default")

        Assert.Equal("Default@bracket.sldprt", component.Key)
        Assert.Equal("bracket.sldprt", component.Key(False))
        Assert.Equal("frame.sldasm", document.Key)
        Assert.Equal("Cut-List-Item1@frame.sldprt", cutListItem.Key)
    End Sub

End Class
