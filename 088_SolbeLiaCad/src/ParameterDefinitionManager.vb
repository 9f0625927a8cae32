' Holds ParameterDefinition objects keyed by parameter path, together with the data sources they
' were built with. Parse creates a definition for every ParameterDefinition element at any depth
' below the given element. It stores each under its ParameterPath and attaches one
' AutoFillDefinition per direct AutoFill child. The indexer setter keeps the first definition for
' a path and gives each stored one a back-reference to this manager.
Imports SolbeLia.Data
Imports SolbeLia.Data.DataSource
Imports System.Xml.Linq

Public Class ParameterDefinitionManager
    Private _definitions As New Dictionary(Of String, ParameterDefinition)
    Private _dataSources As DataSourceDictionary


    Public Sub New(ByVal dataSources As DataSourceDictionary)
        _dataSources = dataSources
    End Sub

    Public ReadOnly Property DataSources() As DataSourceDictionary
        Get
            Return _dataSources
        End Get
    End Property

    Public Shared Function Parse(ByVal definitions As XElement, ByVal dataSources As DataSourceDictionary) As ParameterDefinitionManager
        Dim parameterDefinitionNamespace As XNamespace = "http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd"

        Dim definitionsName = parameterDefinitionNamespace.GetName("ParameterDefinition")
        Dim autoFillName = parameterDefinitionNamespace.GetName("AutoFill")
        Dim newParameterDefinitionManager = New ParameterDefinitionManager(dataSources)

        For Each ele In definitions.Descendants(definitionsName)
            Dim newParameterDefinition = New ParameterDefinition(ele)

            ' If the path is already registered, the setter keeps the earlier definition.
            newParameterDefinitionManager(newParameterDefinition.ParameterPath) = newParameterDefinition

            ' Elements looks only at direct children, so deeper AutoFill elements are not picked
            ' up.
            Dim autoFills = From e In ele.Elements(autoFillName) Select New AutoFillDefinition(e)

            newParameterDefinition.AutoFillDefinitions.AddRange(autoFills)
        Next

        Return newParameterDefinitionManager
    End Function

    Public Function GetDefinitionsReferencingDataTable(ByVal tableRef As String) As ParameterDefinition()
        Dim matchingDefinitions As New List(Of ParameterDefinition)

        For Each pd In Me._definitions.Values
            ' Comparison is invariant and case-insensitive. The result is an empty array when
            ' nothing matches.
            If String.Equals(pd.DataTableRef, tableRef, StringComparison.InvariantCultureIgnoreCase) Then
                matchingDefinitions.Add(pd)
            End If
        Next

        Return matchingDefinitions.ToArray
    End Function


    Default Public Property Item(ByVal parameterPath As String) As ParameterDefinition
        Get
            ' An unknown path returns Nothing instead of throwing KeyNotFoundException.
            If Me._definitions.ContainsKey(parameterPath) Then
                Return Me._definitions(parameterPath)
            End If

            Return Nothing
        End Get
        Set(ByVal value As ParameterDefinition)
            ' For an existing path, the new value is neither stored nor given a manager reference.
            If Me._definitions.ContainsKey(parameterPath) Then
                Return
            End If

            value.ParameterDefinitionManager = Me
            Me._definitions.Add(parameterPath, value)
        End Set
    End Property

End Class
