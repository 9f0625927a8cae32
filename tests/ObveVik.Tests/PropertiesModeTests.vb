Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik
Imports Xunit

Public Class PropertiesModeTests

    ' The properties mode as the add-in shows it: the profile's properties mode is activated on the document open in
    ' SOLIDWORKS, its variables read the document's custom properties; an edit is pending until the mode applies it.
    ' The part is in the Document Manager's form, its properties' types named.
    <Fact>
    Public Sub ReadEditAndApplyTheActiveDocumentsProperties()
        Dim part = Path.Combine(DocumentJobsHost.NewFolder(), "Bracket.SLDPRT")
        File.WriteAllText(part, <SwDMDocument activeConfiguration="Default">
                                    <Property name="Description" type="swDmCustomInfoText" value="Bracket"/>
                                    <Property name="PartNo" type="swDmCustomInfoText" value="100-001"/>
                                    <Configuration name="Default"/>
                                </SwDMDocument>.ToString())
        Dim host = DocumentJobsHost.WithProfile()
        Dim errors, warnings As Integer
        Dim document = host.SolidWorks.OpenDoc6(part, 1, 0, "", errors, warnings)

        Dim section = host.Application.Profile.Root.FindChildren(Of PropertiesModeSection)().Single()
        host.Application.ActivatePropertiesMode(section, Nothing)
        host.Application.RunPendingTasks()

        Dim mode = DirectCast(host.Application.ActiveMode, PropertiesMode)
        Dim item = mode.SelectedItem
        Assert.Equal("Bracket", item.Variable("Description").Value)
        Assert.Equal("100-001", item.Variable("PartNo").Value)

        item.Variable("Description").Value = "Bracket, welded"
        Assert.Equal("Bracket, welded", item.Variable("Description").Value)
        Assert.Contains(item.BomRow.AllCacheItems, Function(c) c.HasChanges)
        mode.ApplyChanges()
        Assert.DoesNotContain(item.BomRow.AllCacheItems, Function(c) c.HasChanges)
        Assert.Equal("Bracket, welded", document.CustomInfo2("", "Description"))

        document.Save3(1, errors, warnings)
        host.SolidWorks.CloseDoc(part)
        document = host.SolidWorks.OpenDoc6(part, 1, 0, "", errors, warnings)
        Assert.Equal("Bracket, welded", document.CustomInfo2("", "Description"))
    End Sub

    ' A part that is a weldment and sheet metal is classified as both and as no regular part.
    <Fact>
    Public Sub AWeldedSheetMetalPartIsNoRegularPart()
        Dim part = Path.Combine(DocumentJobsHost.NewFolder(), "Frame.SLDPRT")
        File.WriteAllText(part, <StandInDocument type="1">
                                    <Configuration name="Default"/>
                                    <Feature name="Weldment" type="WeldmentFeature"/>
                                    <Feature name="Sheet-Metal1" type="SheetMetal"/>
                                </StandInDocument>.ToString())
        Dim host = DocumentJobsHost.WithProfile()
        Dim errors, warnings As Integer
        host.SolidWorks.OpenDoc6(part, 1, 0, "", errors, warnings)
        host.Application.ActivatePropertiesMode(host.Application.Profile.Root.FindChildren(Of PropertiesModeSection)().Single(), Nothing)
        host.Application.RunPendingTasks()

        Dim bits = DirectCast(host.Application.ActiveMode, PropertiesMode).SelectedItem.BomRow.ClassificationBitmask
        Assert.Equal(ClassificationBitmask.WeldmentPart Or ClassificationBitmask.SheetMetalPart,
                     bits And (ClassificationBitmask.WeldmentPart Or ClassificationBitmask.SheetMetalPart Or ClassificationBitmask.RegularPart))
    End Sub

    ' A rule of the profile checks the variable's value: a value that passes it is valid, an empty one fails it.
    <Fact>
    Public Sub AValueThatPassesTheProfilesValidationIsValid()
        Dim part = Path.Combine(DocumentJobsHost.NewFolder(), "Bracket.SLDPRT")
        File.WriteAllText(part, <SwDMDocument activeConfiguration="Default">
                                    <Property name="Description" type="swDmCustomInfoText" value="Bracket"/>
                                    <Configuration name="Default"/>
                                </SwDMDocument>.ToString())
        Dim host = DocumentJobsHost.WithProfile("Validation.cwpx")
        Dim errors, warnings As Integer
        host.SolidWorks.OpenDoc6(part, 1, 0, "", errors, warnings)
        host.Application.ActivatePropertiesMode(host.Application.Profile.Root.FindChildren(Of PropertiesModeSection)().Single(), Nothing)
        host.Application.RunPendingTasks()

        Dim description = DirectCast(host.Application.ActiveMode, PropertiesMode).SelectedItem.Variable("Description")
        Assert.True(description.IsValid)
        Assert.Equal("", description.ValidationMessage)

        description.Value = ""
        Assert.False(description.IsValid)
        Assert.Equal("Value cannot be empty.", description.ValidationMessage)
    End Sub

End Class
