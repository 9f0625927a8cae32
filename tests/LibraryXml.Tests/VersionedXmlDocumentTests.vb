Imports System.IO
Imports SolbeLia.Library.Xml
Imports Xunit

Public Class VersionedXmlDocumentTests

    <Fact>
    Public Sub LoadConvertsOlderVersionToCurrent()
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        File.WriteAllText(fileName, "<Sample xmlns=""http://www.solbelia.com/Schemas/Sample.1.0.0.xsd""><Item Text=""a""/></Sample>")
        Try
            Dim document As New SampleDocument
            Dim result As ConversionResult = document.Load(fileName)

            Assert.Equal(ConversionLevel.Converted, result.ConversionLevel)
            Assert.Equal("1.1.0", result.CurrentVersion.ToString())
            Dim item As XElement = document.Document.Root.Elements(XName.Get("Item", SampleDocument.CurrentNamespace)).Single()
            Assert.Equal("a", item.Attribute("Name").Value)
            Assert.True(document.HasChanges)
            Assert.Equal(fileName, document.FullPath)
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub LoadOfUnknownDocumentReportsErrorsPerVersion()
        Dim document As New SampleDocument
        Dim ex = Assert.Throws(Of UnknownDocumentException)(
            Sub() document.Load(Xml.XmlReader.Create(New StringReader("<Sample xmlns=""http://www.solbelia.com/Schemas/Sample.1.0.0.xsd""><Item/></Sample>"))))

        Assert.Equal({"1.1.0", "1.0.0"}, ex.Errors.Keys.Select(Function(v) v.ToString()).ToArray())
        Assert.Null(document.Document)
    End Sub

End Class
