' Models a list variable whose settings live as attributes and ListFilter child elements of a List
' element. Scalar settings map to attributes through the base indexer, and Boolean and enum
' settings are parsed from text with fallbacks when the text does not parse. The ListFilters
' collection is held in a field that the loading constructor builds from the existing ListFilter
' children. UpdateListFilters copies that field back into the XML whenever the collection is
' assigned. CreateElement supplies defaults for a new variable.
Namespace SolbeLia.ObveVik
Public Class ListVariableType
    Inherits VariableType


    Friend Sub New(e As XElement, s As VariableSection)
        MyBase.New(e, s)
        ' Wraps each ListFilter child of the loaded element in a ListFilter object, in document
        ' order, so ListFilters reflects the XML without rewriting it.
        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
        Dim listfilterName = ns.GetName("ListFilter")
        Dim filters As New List(Of ListFilter)
        For Each lf In Element.Elements(listfilterName)
            filters.Add(New ListFilter(lf))
        Next
        _listFilters = filters
    End Sub

    Sub New(ByVal s As VariableSection)
        MyBase.New(s)
        ' A new variable starts with an empty filter list rather than Nothing.
        _listFilters = New List(Of ListFilter)
    End Sub


    <IsProfileSectionReference(GetType(ListSection))>
    Public Property ListRef() As String
        Get
            Return Me("ListRef", Element)
        End Get
        Set(ByVal Value As String)
            Me("ListRef", Element) = Value
        End Set
    End Property

    Public Property DisplayColumnRef() As String
        Get
            Return Me("DisplayColumnRef", Element)
        End Get
        Set(ByVal Value As String)
            Me("DisplayColumnRef", Element) = Value
        End Set
    End Property

    Public Property OrderByColumnRef() As String
        Get
            Return Me("OrderByColumnRef", Element)
        End Get
        Set(ByVal Value As String)
            Me("OrderByColumnRef", Element) = Value
        End Set
    End Property

    Private _listFilters As IEnumerable(Of ListFilter)
    Public Property ListFilters As IEnumerable(Of ListFilter)
        Get
            Return _listFilters
        End Get
        Set(value As IEnumerable(Of ListFilter))
            ' Assigning replaces the whole collection and then rewrites the ListFilter children of
            ' Element to match it.
            _listFilters = value
            UpdateListFilters()
        End Set
    End Property

    Private Sub UpdateListFilters()
        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
        Dim listFilterName = ns.GetName("ListFilter")
        ' The matching children are copied to an array first, because removing nodes while
        ' enumerating the live Elements sequence would disturb the enumeration.
        Dim existingFilters = Element.Elements(listFilterName).ToArray()

        For Each filterElement In existingFilters
            filterElement.Remove()
        Next

        ' Assigning Nothing leaves the element with no ListFilter children and makes ListFilters
        ' return Nothing.
        If _listFilters Is Nothing Then
            Exit Sub
        End If

        ' Filters are appended after the remaining children, in the collection's order.
        For Each filter In _listFilters
            Me.Element.Add(filter.Element)
        Next
    End Sub

    Public Property EditMode() As ListEditMode
        Get
            Dim result As ListEditMode
            ' If the attribute text does not name an enum member, TryParse leaves result at the
            ' enum's default value, and that value is returned.
            [Enum].TryParse(Me("EditMode", Element), result)
            Return result
        End Get
        Set(ByVal Value As ListEditMode)
            Me("EditMode", Element) = Value.ToString()
        End Set
    End Property

    Public Property IsAscending() As Boolean
        Get
            Dim result As Boolean
            ' Boolean.TryParse accepts True or False in any letter case, and missing or other text
            ' yields False.
            Boolean.TryParse(Me("IsAscending", Element), result)
            Return result
        End Get
        Set(ByVal Value As Boolean)
            ' Invariant culture keeps the stored text as True or False whatever the current
            ' culture is.
            Me("IsAscending", Element) = Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property IsDistinct() As Boolean
        Get
            Dim result As Boolean
            Boolean.TryParse(Me("IsDistinct", Element), result)
            Return result
        End Get
        Set(ByVal Value As Boolean)
            Me("IsDistinct", Element) = Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Friend Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
        Dim list = ns.GetName("List")
        Dim xListRef = XNamespace.None.GetName("ListRef")
        Dim displayColumnName = XNamespace.None.GetName("DisplayColumnRef")
        Dim orderbyColumnName = XNamespace.None.GetName("OrderByColumnRef")
        Dim xEditMode = XNamespace.None.GetName("EditMode")
        Dim xIsDistinct = XNamespace.None.GetName("IsDistinct")
        Dim xIsAscending = XNamespace.None.GetName("IsAscending")
        Dim mode = XNamespace.None.GetName("SearchFilterMode")
        Dim varNs As XNamespace = "http://www.w3.org/2000/xmlns/"
        Dim varNsName = varNs.GetName("var")

        ' Defaults for a new list are empty references, Editable mode, IsDistinct and IsAscending
        ' set to False, and search mode Contains. The search mode is stored as the member name,
        ' which the SearchFilterMode getter parses back.
        Dim result As XElement = New XElement(list)
        result.Add(New XAttribute(xListRef, String.Empty))
        result.Add(New XAttribute(displayColumnName, String.Empty))
        result.Add(New XAttribute(orderbyColumnName, String.Empty))
        result.Add(New XAttribute(xEditMode, ListEditMode.Editable.ToString()))
        result.Add(New XAttribute(xIsDistinct, False.ToString(System.Globalization.CultureInfo.InvariantCulture)))
        result.Add(New XAttribute(xIsAscending, False.ToString(System.Globalization.CultureInfo.InvariantCulture)))
        result.Add(New XAttribute(mode, SearchFilterMode.Contains))
        result.Add(New XAttribute(varNsName, ns.NamespaceName))
        AddDefaultValue(result)

        ' Filters already held in _listFilters are attached to the new element, and the check
        ' keeps a Nothing field from failing the loop.
        If Not _listFilters Is Nothing Then
            For Each filter In _listFilters
                result.Add(filter.Element)
            Next
        End If
        Return result
    End Function

    Public Property SearchFilterMode As SearchFilterMode
        Get
            Dim result As SearchFilterMode
            ' Unlike EditMode, text that does not parse falls back to Contains, the same value
            ' CreateElement writes as the default.
            If [Enum].TryParse(Me("SearchFilterMode", Element), result) Then
                Return result
            Else
                Return SearchFilterMode.Contains
            End If
        End Get
        Set(value As SearchFilterMode)
            Me("SearchFilterMode", Element) = value.ToString()
        End Set
    End Property


End Class
End Namespace
