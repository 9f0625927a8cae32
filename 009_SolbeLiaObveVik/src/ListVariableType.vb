' Wraps a var:List element that describes a variable whose values come from a list section, and
' exposes its settings as typed properties that read from and write to that element. Scalar
' settings live as strings on the element and are parsed on every read, so none of them is cached.
' Filters and distinct columns are instead held as wrapper lists, which must be kept in step with
' the element's child elements. Setting either collection rebuilds the matching children, and
' CreateElement produces the default markup for a new list variable.
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Activities.Api
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class ListVariableType
    Inherits VariableType
    ''' <summary>
    ''' Loads from existing markup by wrapping each ListFilter and DistinctColumn child once, so
    ''' both lists reflect the element as it was when this constructor ran.
    ''' </summary>
    Friend Sub New(ByVal e As XElement, ByVal s As VariableSection)
        MyBase.New(e, s)

        Dim filterList As New List(Of ListFilter)
        For Each filterElement In Me.Element.<var:ListFilter>
            filterList.Add(New ListFilter(filterElement))
        Next
        _listFilters = filterList

        Dim distinctList As New List(Of DistinctColumn)
        For Each distinctElement In Me.Element.<var:DistinctColumn>
            distinctList.Add(New DistinctColumn(distinctElement))
        Next
        _distinctColumns = distinctList
    End Sub

    ''' <summary>
    ''' New variables start with empty collections, so ListFilters and DistinctColumns return empty
    ''' sequences rather than Nothing until a setter assigns Nothing.
    ''' </summary>
    Public Sub New(ByVal s As VariableSection)
        MyBase.New(s)
        _listFilters = New List(Of ListFilter)
        _distinctColumns = New List(Of DistinctColumn)
    End Sub

    ''' <summary>
    ''' The attribute marks this value as a reference to a ListSection.
    ''' </summary>
    <IsProfileSectionReference(GetType(ListSection))> Public Property ListRef As String
        Get
            Return Me.Item("ListRef", Element)
        End Get
        Set(ByVal value As String)
            Me.Item("ListRef", Element) = value
        End Set
    End Property

    Public Property DisplayColumnRef As String
        Get
            Return Me.Item("DisplayColumnRef", Element)
        End Get
        Set(ByVal value As String)
            Me.Item("DisplayColumnRef", Element) = value
        End Set
    End Property

    Public Property OrderByColumnRef As String
        Get
            Return Me.Item("OrderByColumnRef", Element)
        End Get
        Set(ByVal value As String)
            Me.Item("OrderByColumnRef", Element) = value
        End Set
    End Property

    Public Property ListFilters As IEnumerable(Of ListFilter)
        Get
            Return _listFilters
        End Get
        Set(ByVal value As IEnumerable(Of ListFilter))
            _listFilters = value
            UpdateListFilters()
        End Set
    End Property

    ''' <summary>
    ''' Replaces every ListFilter child with the elements of the current collection, which keeps the
    ''' markup in step with _listFilters; assigning Nothing leaves the element with no filter
    ''' children.
    ''' </summary>
    Private Sub UpdateListFilters()
        ' ToArray takes a snapshot first, because removing nodes while enumerating the live query
        ' would disturb the enumeration.
        Dim elements = Me.Element.<var:ListFilter>.ToArray
        For Each toRemove In elements
            toRemove.Remove()
        Next

        If _listFilters Is Nothing Then
            Return
        End If

        For Each filter In _listFilters
            Me.Element.Add(filter.Element)
        Next
    End Sub

    Public Property DistinctColumns As IEnumerable(Of DistinctColumn)
        Get
            Return _distinctColumns
        End Get
        Set(ByVal value As IEnumerable(Of DistinctColumn))
            _distinctColumns = value
            UpdateDistinctColumns()
        End Set
    End Property

    ''' <summary>
    ''' Performs the same rebuild as UpdateListFilters, but for DistinctColumn children.
    ''' </summary>
    Private Sub UpdateDistinctColumns()
        Dim elements = Me.Element.<var:DistinctColumn>.ToArray
        For Each toRemove In elements
            toRemove.Remove()
        Next

        If _distinctColumns Is Nothing Then
            Return
        End If

        For Each column In _distinctColumns
            Me.Element.Add(column.Element)
        Next
    End Sub

    Public Property EditMode As ListEditMode
        Get
            Dim returnValue As ListEditMode = ListEditMode.Editable
            [Enum].TryParse(Me.Item("EditMode", Element), returnValue)
            Return returnValue
        End Get
        Set(ByVal value As ListEditMode)
            Me.Item("EditMode", Element) = value.ToString
        End Set
    End Property

    Public Property IsAscending As Boolean
        Get
            Dim returnValue As Boolean
            ' A missing or unparseable value reads as False, even though CreateElement writes True
            ' for new elements.
            Boolean.TryParse(Me.Item("IsAscending", Element), returnValue)
            Return returnValue
        End Get
        Set(value As Boolean)
            Me.Item("IsAscending", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property IsDistinct As Boolean
        Get
            Dim returnValue As Boolean
            Boolean.TryParse(Me.Item("IsDistinct", Element), returnValue)
            Return returnValue
        End Get
        Set(value As Boolean)
            Me.Item("IsDistinct", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' Builds the default markup with empty references, ascending order, no distinct filtering and
    ''' Contains search, then appends as children any filters and distinct columns already held in
    ''' the fields.
    ''' </summary>
    Friend Overrides Function CreateElement() As XElement
        Dim returnValue = <var:List
                              ListRef=<%= String.Empty %>
                              DisplayColumnRef=<%= String.Empty %>
                              OrderByColumnRef=<%= String.Empty %>
                              EditMode=<%= ListEditMode.Editable.ToString %>
                              IsDistinct=<%= False.ToString(Globalization.CultureInfo.InvariantCulture) %>
                              IsAscending=<%= True.ToString(Globalization.CultureInfo.InvariantCulture) %>
                              SearchFilterMode=<%= SearchFilterMode.Contains %>/>

        AddDefaultValue(returnValue)

        If Not _listFilters Is Nothing Then
            For Each filter In _listFilters
                returnValue.Add(filter.Element)
            Next
        End If

        If Not _distinctColumns Is Nothing Then
            For Each column In _distinctColumns
                returnValue.Add(column.Element)
            Next
        End If
        Return returnValue
    End Function

    Public Property SearchFilterMode As SearchFilterMode
        Get
            Dim returnValue As SearchFilterMode
            ' The parse result is checked, so an absent or unrecognised value falls back to
            ' Contains, which is the same default that CreateElement writes.
            If [Enum].TryParse(Me.Item("SearchFilterMode", Element), returnValue) Then
                Return returnValue
            End If
            Return SearchFilterMode.Contains
        End Get
        Set(value As SearchFilterMode)
            Me.Item("SearchFilterMode", Element) = value.ToString
        End Set
    End Property

End Class
End Namespace
