Imports System.Globalization
Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Resources
Imports Xunit

Public Class StringResourceTests

    Private Shared Function LoadFinnish() As StringResource
        Dim strings As New StringResource
        strings.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", "Strings.xml"))
        DirectCast(strings, ITranslationProvider).CurrentLanguage = New CultureInfo("fi-FI")
        Return strings
    End Function

    <Fact>
    Public Sub TranslateReadsTheValueOfTheCurrentLanguage()
        Dim strings As StringResource = LoadFinnish()

        Assert.Equal("Avaa" & vbNewLine & "tiedosto", strings.Translate("Menu.Open"))
        Assert.False(strings.HasChanges)
    End Sub

    <Fact>
    Public Sub PathExistsFindsStringsOfASection()
        Dim strings As StringResource = LoadFinnish()

        Assert.True(strings.PathExists("Menu.Open"))
        Assert.False(strings.PathExists("Menu.Close"))
    End Sub

    <Fact>
    Public Sub MissingKeyTakesTheDefaultAndIsWrittenOnSave()
        Dim strings As StringResource = LoadFinnish()

        Assert.Equal(String.Empty, strings.Translate("Menu.Close"))
        Assert.Equal("Tallenna", strings.Translate("Menu.Save", "Tallenna"))
        Assert.True(strings.HasChanges)

        Dim copy As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        Try
            strings.SaveAs(copy)
            Dim reloaded As New StringResource
            reloaded.Load(copy)
            DirectCast(reloaded, ITranslationProvider).CurrentLanguage = New CultureInfo("fi-FI")
            Assert.Equal("Tallenna", reloaded.Translate("Menu.Save"))
        Finally
            File.Delete(copy)
        End Try
    End Sub

    Private Const MenuSection As String = "<Section xmlns='http://www.solbelia.com/Schemas/Library/StringResource.1.2.0.xsd' Name='Menu'><Section Name='File'/><String Name='Open' Id='s-open'/></Section>"

    <Fact>
    Public Sub ClearingSectionsKeepsTheStrings()
        Dim menu As New Section(XElement.Parse(MenuSection), New StringResource)
        menu.Sections.Clear()
        Assert.Equal({"String"}, menu.Element.Elements().Select(Function(x) x.Name.LocalName))
    End Sub

    <Fact>
    Public Sub ClearingStringsKeepsTheSections()
        Dim menu As New Section(XElement.Parse(MenuSection), New StringResource)
        menu.Strings.Clear()
        Assert.Equal({"Section"}, menu.Element.Elements().Select(Function(x) x.Name.LocalName))
    End Sub

End Class
