Imports System.IO
Imports System.Xml
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Xml
Imports Xunit

Public Class ParameterLinkDocumentTests

    Private Const LinkNamespace As String = "http://www.solbelia.com/Schemas/Cad/ParameterLink.1.1.0.xsd"

    Private Shared ReadOnly Schemas As New SchemaSource(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas"))

    <Fact>
    Public Sub CurrentLinkDataLoadsUnconvertedAndUnknownDataIsRefused()
        Dim data As String = "<ParameterLinks xmlns=""" & LinkNamespace & """><ParameterLink TargetParameterRef=""Width""><ParameterLinkType Id=""T1"" Name=""Length""/></ParameterLink></ParameterLinks>"
        Dim document As New ParameterLinkDocument(Schemas)

        Dim result As ConversionResult = document.Load(New XmlTextReader(New StringReader(data)))

        Assert.Equal(ConversionLevel.None, result.ConversionLevel)
        Assert.Equal("Width", document.Document.Root.Elements(XName.Get("ParameterLink", LinkNamespace)).Single().@TargetParameterRef)

        Dim unknown = Assert.Throws(Of UnknownDocumentException)(
            Sub() document.Load(New XmlTextReader(New StringReader("<ParameterLinks xmlns=""" & LinkNamespace & """><Other/></ParameterLinks>"))))
        Assert.Equal({"1.1.0", "1.0.0", "2007.3.2"}, unknown.Errors.Keys.Select(Function(v) v.ToString()).ToArray())
    End Sub

End Class
