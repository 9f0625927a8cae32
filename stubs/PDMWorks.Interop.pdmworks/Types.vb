' Stand-in for the PDMWorks Workgroup interop (PDMWorks.Interop.pdmworks): enumerations and interfaces.
' The three search enumerations are listed by name (107 SearchCriteriaProvider strips the "pdmw" prefix);
' their members and values are the stand-in's own.

Namespace PDMWorks.Interop.pdmworks

    Public Enum PDMWAndOr
        pdmwAnd = 0
        pdmwOr = 1
    End Enum

    Public Enum PDMWPropertyType
        pdmwName = 0
        pdmwNumber = 1
        pdmwDescription = 2
        pdmwRevision = 3
        pdmwStatus = 4
        pdmwOwner = 5
        pdmwProject = 6
        pdmwCustomProperty = 7
    End Enum

    Public Enum PDMWConditionType
        pdmwContains = 0
        pdmwDoesNotContain = 1
        pdmwIs = 2
        pdmwIsNot = 3
        pdmwBeginsWith = 4
        pdmwEndsWith = 5
        pdmwGreaterThan = 6
        pdmwLessThan = 7
    End Enum

    Public Interface IPDMWConnection
        Sub Login(UserName As String, Password As String, VaultName As String, Port As Integer, DataPort As Integer)
        Sub Logout()
        Function GetSearchOptionsObject() As PDMWSearchOptions
        Function Search(Options As PDMWSearchOptions) As PDMWSearchResults
    End Interface

    Public Interface PDMWSearchCriteria
        Sub AddCriteria(AndOr As PDMWAndOr, PropertyType As PDMWPropertyType, PropertyName As String, Condition As PDMWConditionType, Value As Object)
    End Interface

    Public Interface PDMWSearchOptions
        Property IgnoreCase As Boolean
        Property IgnoreLinks As Boolean
        Property IncludeHiddenDocuments As Boolean
        Property SearchConfigSpecificProperties As Boolean
        Property SearchOnlyChildrenOf As String
        ReadOnly Property SearchCriteria As PDMWSearchCriteria
    End Interface

    Public Interface PDMWSearchResults
        Inherits IEnumerable
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Integer) As PDMWSearchResult
    End Interface

    Public Interface PDMWSearchResult
        ReadOnly Property Name As String
        ReadOnly Property Number As String
        ReadOnly Property Description As String
        ReadOnly Property ConfigurationName As String
        ReadOnly Property Owner As String
        ReadOnly Property ParentPath As String
        ReadOnly Property project As String
        ReadOnly Property Revision As String
        ReadOnly Property Status As String
        ReadOnly Property Document As PDMWDocument
    End Interface

    Public Interface PDMWDocument
        ReadOnly Property Name As String
        ReadOnly Property Owner As String
        ReadOnly Property Properties As PDMWProperties
        ReadOnly Property Configurations As PDMWConfigurations
        Function TakeOwnership() As Integer
        Function ReleaseOwnership() As Integer
        Function ChangeOwner(NewOwner As String) As Integer
    End Interface

    Public Interface PDMWConfigurations
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Integer) As PDMWConfiguration
    End Interface

    Public Interface PDMWConfiguration
        ReadOnly Property Name As String
        ReadOnly Property Properties As PDMWProperties
    End Interface

    Public Interface PDMWProperties
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(Index As Integer) As PDMWProperty
        Function Add(Name As String) As PDMWProperty
        Sub Update()
    End Interface

    Public Interface PDMWProperty
        ReadOnly Property Name As String
        Property Value As String
    End Interface

End Namespace
