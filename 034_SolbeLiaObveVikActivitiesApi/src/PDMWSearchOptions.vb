' Search settings made of case, link and hidden-document flags, a config-specific property switch,
' an optional parent restriction and a list of criteria.
Imports System.Collections.Generic
Public Class PDMWSearchOptions
    Public Property IgnoreCase As Boolean
    Public Property IgnoreLinks As Boolean
    Public Property IncludeHiddenDocuments As Boolean
    Public Property SearchConfigSpecificProperties As Boolean
    Public Property SearchOnlyChildrenOf As String

    Private _searchCriterias As New List(Of PDMWSearchCriteriaData)
    ''' <summary>
    ''' Starts as an empty list and has no setter, so callers add criteria to the existing list
    ''' rather than assign a new one.
    ''' </summary>
    Public ReadOnly Property SearchCriterias As IList(Of PDMWSearchCriteriaData)
        Get
            Return _searchCriterias
        End Get
    End Property
End Class
