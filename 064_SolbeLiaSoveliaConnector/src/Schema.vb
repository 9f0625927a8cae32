' Reads a Sovelia schema from JSON into typed data-contract objects and builds lookup tables over
' it. SoveliaSchema keeps the raw text next to the parsed result, so PersistSchemaTo writes the
' exact input back out and FromFile can reload it. Both constructors end with the same steps: they
' build type, field, user and class dictionaries and two closures for relation and type lookups.
' SoveliaResources pairs raw and parsed resource data in the same way, and SoveliaUser takes its
' identity from its login.
Imports System.Runtime.Serialization
Imports SolbeLia.Library

Public Class SoveliaSchema
    Private ReadOnly _parsedSchema As ParsedSoveliaSchema
    Private ReadOnly _rawSchema As String
    Public ReadOnly Property ParsedSchema As ParsedSoveliaSchema
        Get
            Return _parsedSchema
        End Get
    End Property
    Public ReadOnly Property RawSchema As String
        Get
            Return _rawSchema
        End Get
    End Property
    Public Sub New(rawSchema As String)
        _rawSchema = rawSchema
        ' The parsed object sits two levels down under Result in a GenericResponse envelope; if
        ' either level is Nothing, the next line fails with a NullReferenceException.
        Dim response = Application.JSON.GetObject(Of GenericResponse(Of ParsedSoveliaSchema))(rawSchema)
        _parsedSchema = response.Result.Result
        ' _parsedSchema must be assigned before these lines, because each of them reads through
        ' the ParsedSchema property.
        _typeSchema = ParsedSchema.ToTypeDict
        _fieldSchema = ParsedSchema.ToFieldDict
        _userSchema = ParsedSchema.ToUserDict
        _classSchema = ParsedSchema.ToClassDict
        _relationFinder = ParsedSchema.CreateRelationFinder()
        _typeFinder = ParsedSchema.CreateTypeFinder()
    End Sub
    ''' <summary>
    ''' Skips parsing and does not check that rawSchema matches parsedSchema; RawSchema is still the
    ''' text that PersistSchemaTo writes.
    ''' </summary>
    Public Sub New(rawSchema As String, parsedSchema As ParsedSoveliaSchema)
        _rawSchema = rawSchema
        _parsedSchema = parsedSchema
        _typeSchema = ParsedSchema.ToTypeDict
        _fieldSchema = ParsedSchema.ToFieldDict
        _userSchema = ParsedSchema.ToUserDict
        _classSchema = ParsedSchema.ToClassDict
        _relationFinder = ParsedSchema.CreateRelationFinder()
        _typeFinder = ParsedSchema.CreateTypeFinder()
    End Sub
    Private ReadOnly _typeSchema As IDictionary(Of String, SoveliaTypeSchema)
    Public ReadOnly Property TypeSchema As IDictionary(Of String, SoveliaTypeSchema)
        Get
            Return _typeSchema
        End Get
    End Property
    Private ReadOnly _fieldSchema As IDictionary(Of String, SoveliaField)
    Public ReadOnly Property FieldSchema As IDictionary(Of String, SoveliaField)
        Get
            Return _fieldSchema
        End Get
    End Property
    Private ReadOnly _classSchema As IDictionary(Of String, SoveliaClass)
    Public ReadOnly Property ClassSchema As IDictionary(Of String, SoveliaClass)
        Get
            Return _classSchema
        End Get
    End Property
    Private ReadOnly _userSchema As IDictionary(Of String, SoveliaUser)
    Public ReadOnly Property UserSchema As IDictionary(Of String, SoveliaUser)
        Get
            Return _userSchema
        End Get
    End Property
    Public ReadOnly Property TypeTreeSchema As TypeTreeSchema
        Get
            Return ParsedSchema.TypeTreeSchema
        End Get
    End Property
    ''' <summary>
    ''' The relation dictionary is built once, by CreateRelationFinder, and captured here, so each
    ''' call only does a lookup.
    ''' </summary>
    Private _relationFinder As Func(Of String, String, SoveliaClass)
    ''' <summary>
    ''' Returns Nothing when no primary relation class declares the fromClass to toClass pair.
    ''' </summary>
    Public Function GetRelationClass(fromClass As String, toClass As String) As SoveliaClass
        Return _relationFinder.Invoke(fromClass, toClass)
    End Function
    Private _typeFinder As Func(Of String, SoveliaTypeSchema)
    Public Function GetTypeByRelationClassName(className As String) As SoveliaTypeSchema
        Return _typeFinder.Invoke(className)
    End Function
    ''' <summary>
    ''' Writes the original text rather than re-serializing ParsedSchema, so FromFile on the same
    ''' path rebuilds an equivalent schema.
    ''' </summary>
    Public Sub PersistSchemaTo(path As String)
        System.IO.File.WriteAllText(path, RawSchema)
    End Sub
    Public Shared Function FromFile(Path As String) As SoveliaSchema
        Dim raw = System.IO.File.ReadAllText(Path)
        Return New SoveliaSchema(raw)
    End Function
End Class
''' <summary>
''' Unlike SoveliaSchema, both properties are settable, and only FromFile fills them together.
''' </summary>
Public Class SoveliaResources
    Public Property ParsedResources As ParsedResources
    Public Property RawResources As String
    Public Sub PersistResourcesTo(path As String)
        System.IO.File.WriteAllText(path, RawResources)
    End Sub
    Public Shared Function FromFile(Path As String) As SoveliaResources
        Dim result As New SoveliaResources With {
            .RawResources = System.IO.File.ReadAllText(Path)
            }
        Dim response = Application.JSON.GetObject(Of GenericResponse(Of ParsedResources))(result.RawResources)
        result.ParsedResources = response.Result.Result
        Return result
    End Function
End Class
''' <summary>
''' Each DataMember name binds a JSON key to the property under it.
''' </summary>
<DataContract>
Public Class ParsedSoveliaSchema
    <DataMember(Name:="userSchema")>
    Public Property Users As SoveliaUser()
    <DataMember(Name:="fieldSchema")>
    Public Property Fields As SoveliaField()
    <DataMember(Name:="classSchema")>
    Public Property Classes As SoveliaClass()
    <DataMember(Name:="formatSchema")>
    Public Property Formats As SoveliaFormat()
    <DataMember(Name:="identifierSchema")>
    Public Property Identifiers As SoveliaIdentifier()
    <DataMember(Name:="typeTreeSchema")>
    Public Property TypeTreeSchema As TypeTreeSchema
    <DataMember(Name:="counter")>
    Public Property Counter As Integer
    Public Function GetRelations() As SoveliaClass()
        ' Returns Nothing, not an empty array, when Classes is Nothing.
        Return Classes?.Where(Function(c) c.Relation).ToArray
    End Function
    Public Function CreateRelationFinder() As Func(Of String, String, SoveliaClass)
        ' Only primary relation classes with a non-null Relations list add entries to the
        ' dictionary.
        Dim primaryRelations = GetRelations.
                            Where(Function(r) r.Primary And (Not r.Relations Is Nothing))
        Dim relations As New Dictionary(Of String, SoveliaClass)
        For Each c In primaryRelations
            For Each r In c.Relations
                ' A relation with From "Part" and To "Doc" gives the key "Part->Doc".
                ' Dictionary.Add throws ArgumentException if two primary classes declare the same
                ' pair.
                relations.Add($"{r.From}->{r.To}", c)
            Next
        Next
        Return Function(fromClass As String, toClass As String)
                   Dim key = $"{fromClass}->{toClass}"
                   Return If(
                  relations.ContainsKey(key),
                  relations(key),
                  Nothing
                  )
               End Function
    End Function
    Public Function CreateTypeFinder() As Func(Of String, SoveliaTypeSchema)
        ' Inverts the type dictionary so that each class name maps to every type that lists it.
        ' For example, type A with ClassNames {"X","Y"} and type B with {"Y"} give X→[A] and
        ' Y→[A,B], ordered as the type dictionary enumerates.
        Dim typeDict = ToTypeDict.Values.AsEnumerable.
            Where(Function(t) Not t.ClassNames Is Nothing).
            SelectMany(
                Function(t)
                    Return t.ClassNames.SelectMany(Function(c) {New Tuple(Of String, SoveliaTypeSchema)(c, t)})
                End Function).
        GroupBy(Function(t) t.Item1).
        ToDictionary(Function(g) g.Key, Function(g) g.Select(Function(gi) gi.Item2).ToArray)
        ' When several types share a class name, only the first one is returned; an unknown name
        ' gives Nothing.
        Return Function(className As String)
                    Return If(
                    typeDict.ContainsKey(className),
                    typeDict(className).FirstOrDefault,
                    Nothing
                    )
                End Function
    End Function
    ''' <summary>
    ''' Looks up each field name of relationType in fieldDict. The query is lazy, so a name that is
    ''' missing from fieldDict raises KeyNotFoundException only when the result is enumerated. A
    ''' Nothing relationType returns Nothing.
    ''' </summary>
    Public Function GetTypeFields(fieldDict As IDictionary(Of String, SoveliaField), relationType As SoveliaTypeSchema) As IEnumerable(Of SoveliaField)
        Return relationType?.Fields.Select(Function(f) f.Name).Select(
            Function(fieldName) fieldDict(fieldName))
    End Function
End Class
<DataContract>
Public Class SoveliaUser
    <DataMember(Name:="login")>
    Public Property Login As String
    <DataMember(Name:="initials")>
    Public Property Initials As String
    <DataMember(Name:="enabled")>
    Public Property Enabled As Boolean
    <DataMember(Name:="fullname")>
    Public Property FullName As String
    <DataMember(Name:="description")>
    Public Property Description As String
    <DataMember(Name:="email")>
    Public Property Email As String
    <DataMember(Name:="bom")>
    Public Property Bom As Boolean
    Public Overrides Function ToString() As String
        Return $"Login: {Login}, Fullname: {FullName}"
    End Function
    ''' <summary>
    ''' Two users are equal when they have the same runtime type and the same Login; no other
    ''' property is compared.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If Not Me.GetType() Is obj.GetType Then Return False
        Dim c = CType(obj, SoveliaUser)
        Return Me.Login = c.Login
    End Function
    ''' <summary>
    ''' The hash uses Login alone, which keeps it consistent with Equals for use as a dictionary key
    ''' or in a set.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.Login.GetHashCode()
    End Function
End Class
#Disable Warning IDE0011 ' Add braces
#Enable Warning IDE0011 ' Add braces
