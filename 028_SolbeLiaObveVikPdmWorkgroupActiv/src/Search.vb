' Runs a search on a workgroup PDM vault connection as a workflow activity and returns the matches
' through an output argument. Execute copies the four required flags and the optional parent path
' into a new PDMWSearchOptions and appends any supplied criteria. It then passes the options to
' the connection from GetVaultConnection and stores the result in SearchResults. A pending
' cancellation returns before any work is done, and a disabled activity completes without
' searching.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

<ActivityGroup("Interact with WGPDM")>
<CLSCompliant(False)>
Public Class Search
    Inherits PDMWVaultActivity

#Region "Arguments"
    ''' <summary>
    ''' Ignore case
    ''' </summary>
    <RequiredArgument>
    <Category("Input")>
    <Description("Ignore case")>
    Public Property IgnoreCase() As InArgument(Of Boolean)

    ''' <summary>
    ''' Ignore links
    ''' </summary>
    <RequiredArgument>
    <Category("Input")>
    <Description("Ignore links")>
    Public Property IgnoreLinks() As InArgument(Of Boolean)

    ''' <summary>
    ''' Include hidden documents
    ''' </summary>
    <RequiredArgument>
    <Category("Input")>
    <Description("Include hidden documents")>
    Public Property IncludeHiddenDocuments() As InArgument(Of Boolean)

    ''' <summary>
    ''' Search config specific properties
    ''' </summary>
    <RequiredArgument>
    <Category("Input")>
    <Description("Search config specific properties")>
    Public Property SearchConfigSpecificProperties() As InArgument(Of Boolean)


    ''' <summary>
    ''' Search only children of
    ''' </summary>
    <Category("Input")>
    <Description("Search only children of")>
    Public Property SearchOnlyChildrenOf() As InArgument(Of String)

    ''' <summary>
    ''' Search criterias
    ''' </summary>
    <Category("Input")>
    <Description("Search criterias")>
    Public Property SearchCriteria() As InArgument(Of IEnumerable(Of PDMWSearchCriteriaData))
    ''' <summary>
    ''' Search results
    ''' </summary>
    <Category("Output")>
    <Description("Search results")>
    Public Property SearchResults() As OutArgument(Of IEnumerable(Of PDMWSearchResult))

#End Region

#Region "Execute"
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)

        ' This check comes before the base Execute, so a cancelled run skips the base work and
        ' never calls OnCompleted.
        If IsCancellationRequested(context) Then
            Return
        End If

        MyBase.Execute(context)

        ' IsEnabled is read only after the base Execute has run; a disabled activity still signals
        ' completion but leaves SearchResults unset.
        If Not Me.IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If

        Dim searchOptions As New PDMWSearchOptions
        searchOptions.IgnoreCase = Me.IgnoreCase.Get(context)
        searchOptions.IgnoreLinks = Me.IgnoreLinks.Get(context)
        searchOptions.IncludeHiddenDocuments = Me.IncludeHiddenDocuments.Get(context)
        searchOptions.SearchConfigSpecificProperties = Me.SearchConfigSpecificProperties.Get(context)
        searchOptions.SearchOnlyChildrenOf = Me.SearchOnlyChildrenOf.Get(context)

        ' SearchCriteria is optional, so a missing list just adds no criteria instead of failing;
        ' entries are appended in the given order, duplicates included.
        Dim searchCriterias As IEnumerable(Of PDMWSearchCriteriaData) = Me.SearchCriteria.Get(context)
        If searchCriterias IsNot Nothing Then
            For Each criteria As PDMWSearchCriteriaData In searchCriterias
                searchOptions.SearchCriterias.Add(criteria)
            Next
        End If

        ' The search runs synchronously, and whatever the connection returns is assigned to
        ' SearchResults as is.
        Dim results As IEnumerable(Of PDMWSearchResult) = Me.GetVaultConnection(context).Search(searchOptions)
        Me.SearchResults.Set(context, results)

        OnCompleted(context)

    End Sub
#End Region

End Class
