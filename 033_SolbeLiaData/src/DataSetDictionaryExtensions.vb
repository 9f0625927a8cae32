Imports System.Xml.Linq
Imports SolbeLia.Library.Xml
Imports IDataSet = SolbeLia.Interfaces.Data.IDataSet
Imports IDataSetDictionary = SolbeLia.Interfaces.Data.IDataSetDictionary

Partial Public Class DataSetDictionary

#Region " Methods "

    ''' <summary>
    ''' Builds a new dictionary from DataSet elements in the schema namespace. Other elements are
    ''' ignored, and a missing or repeated Id falls back to the name, then to a generated key.
    ''' </summary>
    Public Shared Shadows Function Parse(ByVal source As XElement) As DataSetDictionary
        Dim dictionary As New DataSetDictionary()

        Dim xmlNs As XNamespace = "http://www.solbelia.com/Schemas/Data.1.1.0.xsd"
        Dim dataSetElementName As XName = xmlNs.GetName("DataSet")


        For Each sourceDataSet In source.Elements(dataSetElementName)
            Dim parsedDataSet = SolbeLia.Data.DataSet.Parse(sourceDataSet)
            Dim key As String = parsedDataSet.Id
            If key Is Nothing OrElse dictionary.ContainsKey(key) Then key = parsedDataSet.DataSetName
            If key Is Nothing OrElse dictionary.ContainsKey(key) Then key = Guid.NewGuid().ToString()
            dictionary.Add(key, parsedDataSet)
        Next

        Return dictionary

    End Function

    ''' <summary>
    ''' Places every data set under one DataSets element, then strips namespace declarations from
    ''' the tree to keep the XML short.
    ''' </summary>
    Public Function ToXml() As XElement


        Dim element As XElement

        ' Serialize Data Sets
        element = <data:DataSets xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd"/>


        For Each ds As DataSet In MyBase.Values
            element.Add(ds.ToXml())
        Next

        ' Remove namespace declarations to reduce noise in Xml
        XmlProcessor.RemoveNamespaceDeclarations(element)

        Return element

    End Function

#End Region

End Class
