' Holds one interop connection and exposes login, logout and search through the API interface.
' Search translates the API options into an interop options object obtained from that connection
' and runs the query. It then copies each interop result field by field into an API result,
' wrapping the result's document when one is present.
Imports SolbeLia.ObveVik.Activities.Api

Imports PDMWorks.Interop.pdmworks

<CLSCompliant(False)>
Public Class PDMWVaultConnection
    Inherits PDMWObject
    Implements IPDMWVaultConnection

    ''' <summary>
    ''' Created with the instance, so each PDMWVaultConnection owns its own interop connection for
    ''' Login, Search and Logout.
    ''' </summary>
    Private _connection As PDMWorks.Interop.pdmworks.IPDMWConnection = New PDMWorks.Interop.pdmworks.PDMWConnection

    Public Sub Login(user As String, password As String, vault As String, port As Integer, dataPort As Integer) Implements IPDMWVaultConnection.Login
        _connection.Login(user, password, vault, port, dataPort)
    End Sub

    Public Sub Logout() Implements IPDMWVaultConnection.Logout
        _connection.Logout()
    End Sub

    Public Function Search(options As ObveVik.Activities.Api.PDMWSearchOptions) As IEnumerable(Of ObveVik.Activities.Api.PDMWSearchResult) Implements IPDMWVaultConnection.Search
        Dim items As New List(Of ObveVik.Activities.Api.PDMWSearchResult)

        Dim crntOptions As PDMWorks.Interop.pdmworks.PDMWSearchOptions = CreateRealSearchOptions(options)

        Dim results As PDMWSearchResults = _connection.Search(crntOptions)
        ' Results are added in the order the interop collection enumerates them; no filtering is
        ' applied here.
        For Each o As PDMWorks.Interop.pdmworks.PDMWSearchResult In results
            Dim result As New ObveVik.Activities.Api.PDMWSearchResult()
            result.ConfigurationName = o.ConfigurationName
            result.Description = o.Description
            ' Results without a document keep Document as Nothing rather than getting an empty
            ' wrapper.
            If (o.Document IsNot Nothing) Then
                result.Document = New PDMWDocument(o.Document)
            Else
                result.Document = Nothing
            End If
            result.Name = o.Name
            result.Number = o.Number
            result.Owner = o.Owner
            result.ParentPath = o.ParentPath
            result.Project = o.project
            result.Revision = o.Revision
            result.Status = o.Status
            items.Add(result)
        Next

        Return items
    End Function

    Private Function CreateRealSearchOptions(options As ObveVik.Activities.Api.PDMWSearchOptions) As PDMWorks.Interop.pdmworks.PDMWSearchOptions
        ' The options object comes from the connection itself instead of being constructed
        ' directly.
        Dim crntOptions As PDMWorks.Interop.pdmworks.PDMWSearchOptions = _connection.GetSearchOptionsObject()

        crntOptions.IgnoreCase = options.IgnoreCase
        crntOptions.IgnoreLinks = options.IgnoreLinks
        crntOptions.IncludeHiddenDocuments = options.IncludeHiddenDocuments
        crntOptions.SearchConfigSpecificProperties = options.SearchConfigSpecificProperties
        crntOptions.SearchOnlyChildrenOf = options.SearchOnlyChildrenOf
        ' Criteria are added in list order, each carrying its own and/or operator, property type,
        ' name, condition and value; an empty list adds no criteria.
        For Each crit As PDMWSearchCriteriaData In options.SearchCriterias
            Dim operation As PDMWAndOr = crit.OperationRef
            Dim propertyRef As PDMWPropertyType = crit.PropertyRef
            Dim propertyName As String = crit.PropertyName
            Dim condition As PDMWConditionType = crit.ConditionRef
            Dim value As Object = crit.Value
            crntOptions.SearchCriteria.AddCriteria(operation, propertyRef, propertyName, condition, value)
        Next

        Return crntOptions
    End Function
End Class
