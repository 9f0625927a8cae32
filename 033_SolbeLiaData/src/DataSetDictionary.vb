' Holds DataSets keyed by Id or name and resolves lookups by key first, then by Id. It loads its
' contents from DataSet elements of the data schema namespace, updates every held DataSet in one
' traced pass, and hands out DataViews bound back to itself. The indexer creates and stores an
' empty DataSet on a miss, so reading an unknown name grows the dictionary. The interface indexer
' goes through the same path.
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Linq
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Library.Xml
Imports IDataSetDictionary = SolbeLia.Interfaces.Data.IDataSetDictionary
Imports IDataSet = SolbeLia.Interfaces.Data.IDataSet

Public Class DataSetDictionary
    Inherits Dictionary(Of String, DataSet)
    Implements IDataSetDictionary


#Region "  Methods  "

    ''' <summary>
    ''' Looks up the key first, then scans the values for a matching Id. If several DataSets share
    ''' that Id, the last one enumerated wins, because the loop does not stop at the first match.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(dataSetNameOrId As String) As DataSet
        Get

            Dim foundDataSet As DataSet = Nothing

            If ContainsKey(dataSetNameOrId) Then
                foundDataSet = MyBase.Item(dataSetNameOrId)
            Else
                ' Check to see if there is a dataset with an id of the specified name.
                For Each ds As DataSet In MyBase.Values
                    If String.Equals(ds.Id, dataSetNameOrId) Then

                        foundDataSet = ds
                    End If
                Next
            End If

            ' On a miss the new DataSet is named and keyed with the requested string, so a later
            ' lookup of the same string hits the key directly.
            If foundDataSet Is Nothing Then

                foundDataSet = New DataSet()
                foundDataSet.DataSetName = dataSetNameOrId
                Me.Add(dataSetNameOrId, foundDataSet)
            End If

            Return foundDataSet

        End Get
    End Property

#End Region
#Region "  Interface  "

#Region "  Methods  "

    ''' <summary>
    ''' Replaces all contents and reads only DataSet elements in the schema namespace. A missing or
    ''' repeated Id falls back to the name, then to a generated key.
    ''' </summary>
    Private Sub IDataSetDictionary_Parse(source As XElement) Implements IDataSetDictionary.Parse

        Dim xmlNs As XNamespace = "http://www.solbelia.com/Schemas/Data.1.1.0.xsd"
        Dim dataSetElementName As XName = xmlNs.GetName("DataSet")

        ' Parsing replaces the contents rather than merging into them. For example, if two
        ' elements both have Id "A", the second is keyed by its DataSetName, or by a new GUID if
        ' that name is also taken.
        Me.Clear()

        For Each sourceDataSet In source.Elements(dataSetElementName)
            Dim parsedDataSet = DataSet.Parse(sourceDataSet)
            Dim key As String = parsedDataSet.Id
            If key Is Nothing OrElse ContainsKey(key) Then key = parsedDataSet.DataSetName
            If key Is Nothing OrElse ContainsKey(key) Then key = Guid.NewGuid().ToString()
            MyBase.Add(key, parsedDataSet)
        Next

    End Sub

    Public Sub Update() Implements IDataSetDictionary.Update


        StructuredTraceSource.Instance.TraceInformation("Updating DataSets")
        StructuredTraceSource.Instance.Enter()

        Try

            ' The first DataSet whose Update throws stops the loop, so later ones are not updated.
            ' The error is traced and rethrown wrapped in DataException, and Leave in Finally
            ' keeps Enter and Leave paired.
            For Each ds In Me.Values
                ds.Update()
            Next
            StructuredTraceSource.Instance.TraceInformation("DataSets updated successfully")

        Catch ex As Exception
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, String.Format("Error: {0}", ex.Message))
            Throw New DataException("Error occured when updating datasets", ex)
        Finally
            StructuredTraceSource.Instance.Leave()
        End Try


    End Sub

    Public Function Contains(ByVal dataSetNameOrId As String) As Boolean Implements IDataSetDictionary.Contains
        ' Checks keys only, unlike the indexer, which also matches Ids and adds an entry on a
        ' miss.
        Return ContainsKey(dataSetNameOrId)
    End Function

    Private ReadOnly Property IDataSetDictionary_Item(dataSetNameOrId As String) As System.Data.DataSet Implements IDataSetDictionary.Item
        Get
            Return Me(dataSetNameOrId)
        End Get
    End Property

    Public Function CreateDataView(dataSetRef As String, dataTableRef As String) As System.Data.DataView Implements IDataSetDictionary.CreateDataView

        Dim view = New DataView()
        view.DataSets = Me
        view.DataSetRef = dataSetRef
        view.DataTableRef = dataTableRef

        Return view

    End Function


#End Region

#End Region

End Class
