' Declares data-contract classes that carry schema descriptions: fields, classes, formats,
' identifiers, groups, version sequences and a type tree. The serialized member names are set on
' each DataMember and differ in case, and sometimes in wording, from the property names. A
' SoveliaField points through FieldValues to QueryListRow items, and each row holds
' QueryListColumn cells. A TypeTreeSchema holds one root SoveliaTypeSchema, which nests further
' schemas through SubTypes. Most classes only hold data; the few computed members derive lookups
' from the deserialized arrays and cache nothing except FieldValues.
Imports System.Runtime.Serialization

<DataContract>
Public Class SoveliaField

  <DataMember(Name:="name")> Public Property Name As String
  <DataMember(Name:="label")> Public Property Label As String
  <DataMember(Name:="type")> Public Property Type As String
  <DataMember(Name:="defaultValue")> Public Property DefaultValue As String
  <DataMember(Name:="required")> Public Property Required As Boolean
  <DataMember(Name:="visible")> Public Property Visible As Boolean
  <DataMember(Name:="typeDependantValues")> Public Property TypeDependantValues As Boolean
  <DataMember(Name:="multiSelection")> Public Property MultiSelection As Boolean
  <DataMember(Name:="virtual")> Public Property Virtual As Boolean
  <DataMember(Name:="primary")> Public Property Primary As Boolean
  <DataMember(Name:="sorted")> Public Property Sorted As Boolean
  <DataMember(Name:="searchable")> Public Property Searchable As Boolean
  <DataMember(Name:="editable")> Public Property Editable As Boolean
  <DataMember(Name:="analyzable")> Public Property Analyzable As Boolean
  <DataMember(Name:="sortable")> Public Property Sortable As Boolean
  <DataMember(Name:="custom")> Public Property Custom As Boolean
  <DataMember(Name:="headers")> Public Property Headers As String()
  ''' <summary>
  ''' Holds the field's value data, which may be a flat List, keyed Rows, or both, as FieldValues.
  ''' </summary>
  <DataMember(Name:="values")> Public Property Values As FieldValues

  Public Overrides Function ToString() As String
    Return $"Name: {Name}, Type: {Type}, Label: {Label}"
  End Function

End Class

<DataContract>
Public Class FieldValues
  <DataMember(Name:="list")> Public Property List As String()
  <DataMember(Name:="rows")> Public Property Rows As QueryListRow()

  ''' <summary>
  ''' Cache for ToDict. Once built it is returned as is, so later changes to Rows do not appear in
  ''' it.
  ''' </summary>
  Private _dict As IDictionary(Of String, QueryListRow)

  ''' <summary>
  ''' Maps each row's Key to the row itself. If Rows is Nothing, the method returns Nothing and
  ''' caches nothing, so the next call checks again.
  ''' </summary>
  Public Function ToDict() As IDictionary(Of String, QueryListRow)
    If _dict IsNot Nothing Then
      Return _dict
    End If
    If Rows Is Nothing Then
      Return Nothing
    End If
    ' Enumerable.ToDictionary throws on a duplicate Key or a Nothing Key, and in that case nothing
    ' is cached. Rows with keys "A" and "B" give a two-entry map.
    _dict = Rows.ToDictionary(Function(r) r.Key, Function(r) r)
    Return _dict
  End Function
End Class

<DataContract>
Public Class QueryListRow
  <DataMember(Name:="key")> Public Property Key As String
  <DataMember(Name:="row")> Public Property Columns As QueryListColumn()
  ''' <summary>
  ''' The row's display value is the first column's Value. It is Nothing when there are no columns,
  ''' so a row with cells "x","y" yields "x".
  ''' </summary>
  Public ReadOnly Property Value As String
    Get
      If Columns Is Nothing OrElse Columns.Length = 0 Then
        Return Nothing
      End If
      Return Columns.First.Value
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return $"Key: {Key}"
  End Function

  ''' <summary>
  ''' Two rows are equal only when their runtime types match exactly and their Keys compare equal
  ''' under VB string "=". With that operator a Nothing Key counts as equal to an empty Key.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Nothing OrElse Me.GetType() IsNot obj.GetType() Then
      Return False
    End If

    Return Key = DirectCast(obj, QueryListRow).Key
  End Function

  ''' <summary>
  ''' Hashes by Key to match Equals, so rows can go in hash sets and dictionaries. It needs a
  ''' non-Nothing Key, or the call fails.
  ''' </summary>
  Public Overrides Function GetHashCode() As Integer
    Return Key.GetHashCode()
  End Function
End Class

<DataContract>
Public Class QueryListColumn
  <DataMember(Name:="value")> Public Property Value As String

  Public Overrides Function ToString() As String
    Return $"Value: {Value}"
  End Function

End Class

<DataContract>
Public Class SoveliaClass
  <DataMember(Name:="name")> Public Property Name As String
  <DataMember(Name:="description")> Public Property Description As String
  <DataMember(Name:="primary")> Public Property Primary As Boolean
  <DataMember(Name:="file")> Public Property File As Boolean
  <DataMember(Name:="folder")> Public Property Folder As Boolean
  <DataMember(Name:="fileSystemFolder")> Public Property FileSystemFolder As Boolean
  <DataMember(Name:="relation")> Public Property Relation As Boolean
  <DataMember(Name:="lockParent")> Public Property LockParent As Boolean
  <DataMember(Name:="formats")> Public Property Formats As String()
  <DataMember(Name:="relations")> Public Property Relations As ClassRelation()

  Public Overrides Function ToString() As String
    Return $"Name: {Name}, Description: {Description}"
  End Function

End Class

<DataContract>
Public Class ClassRelation
  <DataMember(Name:="from")> Public Property From As String
  ''' <summary>
  ''' Brackets let the VB keyword To be used as a property name; it is serialized as "to".
  ''' </summary>
  <DataMember(Name:="to")> Public Property [To] As String


  Public Overrides Function ToString() As String
    Return $"From: {From}, To: {[To]}"
  End Function

End Class

<DataContract>
Public Class SoveliaFormat
  <DataMember(Name:="key")> Public Property Key As String
  <DataMember(Name:="description")> Public Property Description As String
  <DataMember(Name:="filter")> Public Property Filter As String


  Public Overrides Function ToString() As String
    Return $"Key: {Key}, Description: {Description}"
  End Function

End Class

<DataContract>
Public Class SoveliaIdentifier
  <DataMember(Name:="name")> Public Property Name As String
  <DataMember(Name:="format")> Public Property Format As String
  <DataMember(Name:="current")> Public Property Current As Integer
  <DataMember(Name:="max")> Public Property Max As Integer

  Public Overrides Function ToString() As String
    Return $"Name: {Name}, Format: {Format}"
  End Function

End Class

<DataContract>
Public Class SoveliaGroup
  ''' <summary>
  ''' The serialized names are groupKey and groupName, but the properties are Key and Name.
  ''' </summary>
  <DataMember(Name:="groupKey")> Public Property Key As String
  <DataMember(Name:="groupName")> Public Property Name As String
End Class

<DataContract>
Public Class SoveliaVersionSequence
  <DataMember(Name:="name")> Public Property Name As String
  <DataMember(Name:="firstBlank")> Public Property FirstBlank As Boolean
  <DataMember(Name:="allowExternal")> Public Property AllowExternal As Boolean
  <DataMember(Name:="incrementType")> Public Property IncrementType As String
  <DataMember(Name:="customValues")> Public Property CustomValues As String()

  Public Overrides Function ToString() As String
    Return $"Name: {Name}"
  End Function

End Class

<DataContract>
Public Class TypeTreeSchema
  ''' <summary>
  ''' Maps "typeSchema" to the root of the type tree. Descendants are reached through SubTypes.
  ''' </summary>
  <DataMember(Name:="typeSchema")> Public Property RootType As SoveliaTypeSchema
End Class

<DataContract>
Public Class SoveliaTypeSchema
  <DataMember(Name:="name")> Public Property Name As String
  <DataMember(Name:="visible")> Public Property Visible As Boolean
  <DataMember(Name:="description")> Public Property Description As String
  <DataMember(Name:="revisionReleaseStatusName")> Public Property RevisionReleaseStatusName As String
  <DataMember(Name:="events")> Public Property Events As String()
  <DataMember(Name:="identifiers")> Public Property Identifiers As String()
  <DataMember(Name:="versionSequences")> Public Property VersionSequences As String()
  <DataMember(Name:="typeFields")> Public Property Fields As TypeField()
  <DataMember(Name:="dependancyValues")> Public Property DependancyValues As DependancyValues()
  ''' <summary>
  ''' Nested schemas of the same shape, so the tree can be walked recursively until SubTypes is
  ''' Nothing.
  ''' </summary>
  <DataMember(Name:="subTypes")> Public Property SubTypes As SoveliaTypeSchema()

  ''' <summary>
  ''' True only when Events holds the exact, case-sensitive entry "New". For example, {"Open","New"}
  ''' gives True, while {"new"} or Nothing gives False.
  ''' </summary>
  Public ReadOnly Property CanBeCreated As Boolean
    Get
      Return Me.Events IsNot Nothing AndAlso Me.Events.Contains("New")
    End Get
  End Property

  ''' <summary>
  ''' Joins the Values of every DependancyValues entry whose FieldName is exactly "ClassName" into
  ''' one sequence. It returns Nothing when DependancyValues is Nothing and an empty sequence when
  ''' no entry matches. The query is lazy and runs again on each enumeration.
  ''' </summary>
  Public ReadOnly Property ClassNames As IEnumerable(Of String)
    Get
      If Me.DependancyValues Is Nothing Then
        Return Nothing
      End If
      Return Me.DependancyValues.Where(Function(d) d.FieldName = "ClassName").SelectMany(Function(d) d.Values)
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return $"Name: {Name}, Description: {Description}, CanBeCreated: {CanBeCreated}"
  End Function

End Class
