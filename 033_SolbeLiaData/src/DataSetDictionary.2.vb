Imports System.Xml.Linq
Imports System.Xml.XPath
Imports SolbeLia.Library.Xml
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Represents a collection of <see>SolbeLia.Data.DataSet</see> objects
''' </summary>
Public Class DataSetDictionary
    Inherits Dictionary(Of String, DataSet)
    ''' <summary>
    ''' Get a particular <see>SolbeLia.Data.DataSet</see> based on its name or id.
    ''' </summary>
    ''' <param name="dataSetNameOrId">Name or Id of the DataSet</param>
    ''' <remarks>If a DataSet with the given name does not exist, a new one is created automatically.</remarks>
    Default Public Overloads ReadOnly Property Item(ByVal dataSetNameOrId As String) As DataSet
        Get
            Dim value As DataSet = Nothing
            ' Keys are usually ids for sets loaded by Parse and names for sets created here, so this
            ' lookup matches either. A null argument throws ArgumentNullException here.
            If ContainsKey(dataSetNameOrId) Then
                value = MyBase.Item(dataSetNameOrId)
            Else
                ' The scan does not stop at the first match, so if several sets share an id
                ' the last one in enumeration order is returned.
                For Each dataSet As DataSet In Values
                    If String.Equals(dataSet.Id, dataSetNameOrId) Then value = dataSet
                Next
            End If
            ' Reading the property adds to the collection. An unknown name or id always yields
            ' a new set keyed and named by that string.
            If value Is Nothing Then
                value = New DataSet
                value.DataSetName = dataSetNameOrId
                Me.Add(dataSetNameOrId, value)
            End If
            Return value
        End Get
    End Property
    ''' <summary>
    ''' Creates a <see cref="DataSetDictionary"/> from the specified XElement
    ''' </summary>
    ''' <param name="source">XML representation of the <see cref="DataSetDictionary"/></param>
    ''' <returns>Deserialized <see cref="DataSetDictionary"/></returns>
    Public Shared Function Parse(ByVal source As System.Xml.Linq.XElement) As DataSetDictionary
        Dim dataSetName As XName = XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd").GetName("DataSet")
        Dim value As New DataSetDictionary
        Dim dataSetElement As XElement
        Dim dataSet As DataSet
        ' Only direct children in the Data schema namespace are read. Other elements are
        ' ignored.
        For Each dataSetElement In source.Elements(dataSetName)
            dataSet = DataSet.Parse(dataSetElement)
            ' A missing or repeated id falls back to the name, then to a generated key.
            Dim key As String = dataSet.Id
            If key Is Nothing OrElse value.ContainsKey(key) Then key = dataSet.DataSetName
            If key Is Nothing OrElse value.ContainsKey(key) Then key = Guid.NewGuid().ToString()
            value.Add(key, dataSet)
        Next
        Return value
    End Function
    ''' <summary>
    ''' XML representation of the <see cref="DataSetDictionary"/>
    ''' </summary>
    Public Function ToXml() As System.Xml.Linq.XElement
        Dim value As XElement = <data:DataSets/>
        For Each dataSet As DataSet In Values
            value.Add(dataSet.ToXml())
        Next
        ' This runs after all child sets are added, so their namespace declarations are
        ' processed too.
        SolbeLia.Library.Xml.XmlProcessor.RemoveNamespaceDeclarations(value)
        Return value
    End Function
    ''' <summary>
    ''' Perform a bulk update/delete of property values based on preceding change in the Property Definitions
    ''' </summary>
    ''' <remarks>Call this after the property definitions have been updated in a view or application.</remarks>
    Public Sub Update()
        SolbeLia.Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation("Updating DataSets")
        SolbeLia.Library.Diagnostics.StructuredTraceSource.Instance.Enter()
        Try
            For Each dataSet As DataSet In Values
                dataSet.Update()
            Next
            SolbeLia.Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation("DataSets updated successfully")
        Catch ex As Exception
            SolbeLia.Library.Diagnostics.StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, String.Format("Error: {0}", ex.Message))
            ' The first failing set stops the loop, and sets already updated keep their
            ' changes.
            Throw New DataException("Error occured when updating datasets", ex)
        Finally
            SolbeLia.Library.Diagnostics.StructuredTraceSource.Instance.Leave()
        End Try
    End Sub
End Class
