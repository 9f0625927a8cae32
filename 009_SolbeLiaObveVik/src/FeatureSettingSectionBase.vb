' Base for named setting features whose Value is kept as a string and converted on demand into the
' ValueType a subclass declares. Name, Description, Value and Type all read and write the
' string-keyed property store. GetPotentialValuesFor supplies the choices for Type. TypedValue
' passes Value through ConvertSingleValue, and CreateTypedList builds an empty List(Of ValueType)
' for collecting converted values.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
  Public MustInherit Class FeatureSettingSectionBase
    Inherits FeatureSection

#Region "Construction"
    ''' <summary>
    ''' Initializes a new instance of the FeatureSettingSectionBase class.
    ''' </summary>
    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Protected Sub New()
    End Sub

#End Region

#Region "Base implementation"
    Public Overrides ReadOnly Property DisplayName() As String
      Get
        Return Name
      End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly As Boolean
      Get
        Return True
      End Get
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the property's Name.
    ''' </summary>
    <IsEditableProperty()> _
    Public Property Name() As String
      Get
        Return [Property]("Name").Value
      End Get
      Set(ByVal value As String)
        [Property]("Name").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the property's Description.
    ''' </summary>
    <IsEditableProperty()> _
    Public Property Description() As String
      Get
        Return [Property]("Description").Value
      End Get
      Set(ByVal value As String)
        [Property]("Description").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the property's Value.
    ''' </summary>
    <ProfileSectionPropertyAttribute()> _
    Public Overridable Property Value() As String
      Get
        Return [Property]("Value").Value
      End Get
      Set(ByVal value As String)
        [Property]("Value").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the property's Type.
    ''' </summary>
    <IsMultipleChoiceProperty()> _
    Public Property Type() As Type
      Get
        ' The stored Type property must be a TypedProfileSectionProperty(Of Type); otherwise CType
        ' throws InvalidCastException.
        Return CType([Property]("Type"), TypedProfileSectionProperty(Of Type)).TypedValue
      End Get
      Set(ByVal value As Type)
        CType([Property]("Type"), TypedProfileSectionProperty(Of Type)).TypedValue = value
      End Set
    End Property

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)
      Select Case prop.PropertyInfo.Name
        Case "Type"
          ' The choices are String, Boolean, every user-defined section type and
          ' ClassificationSectionBase, sorted by simple type name, so Boolean comes before String.
          Dim l As New List(Of Type)(New Type() {GetType(String), GetType(Boolean)})
          l.AddRange(UserDefinedProfileSection.AllUserDefinedSectionTypes)
          l.Add(GetType(ClassificationSectionBase))
          l.Sort(Function(t1 As Type, t2 As Type) _
                 t1.Name.CompareTo(t2.Name))
          Return l
        Case Else
          Return MyBase.GetPotentialValuesFor(prop)
      End Select
    End Function

#End Region

#Region "Typed properties"

    Protected Function CreateTypedList() As System.Collections.IList
      ' Uses reflection to call the parameterless constructor of List(Of ValueType); for example,
      ' a ValueType of Integer yields an empty List(Of Integer), handed back as a non-generic
      ' IList.
      Return DirectCast(MyListType.GetConstructor(New Type() {}).Invoke(New Object() {}), System.Collections.IList)
    End Function

    Protected ReadOnly Property MyListType As Type
      Get
        Return GetType(List(Of )).MakeGenericType(ValueType)
      End Get
    End Property

    Public ReadOnly Property TypedValue As Object
      Get
        Return ConvertSingleValue(Value)
      End Get
    End Property

    ''' <summary>
    ''' Empty input gives the default of a value type (0 for Integer, False for Boolean) or Nothing
    ''' for reference types. File-system types receive relative paths joined to the profile's
    ''' directory, e.g. "data.txt" becomes dir\data.txt. Section types treat the string as an id
    ''' looked up under the root. Anything else goes through Convert.ChangeType with the invariant
    ''' culture, so "1.5" parses the same in every locale and malformed text throws.
    ''' </summary>
    Protected Function ConvertSingleValue(value As String) As Object
      Dim t As Type = ValueType
      Dim result As Object
      If String.IsNullOrEmpty(value) Then
        If t.IsValueType Then
          result = Activator.CreateInstance(t)
        Else
          result = Nothing
        End If
      Else
        If GetType(IO.FileSystemInfo).IsAssignableFrom(t) Then
          Dim p As String = value
          Dim dir As String = RootSection.Profile.DirectoryName

          If String.IsNullOrEmpty(dir) = False AndAlso IO.Path.IsPathRooted(p) = False Then
            p = IO.Path.Combine(dir, p)
          End If
          result = t.GetConstructor(New Type() {GetType(String)}).Invoke(New Object() {p})
        ElseIf GetType(ProfileSection).IsAssignableFrom(t) Then
          result = Root.FindChild(value, False)
        Else
          ' Converts all other types
          result = Convert.ChangeType(value, t, System.Globalization.CultureInfo.InvariantCulture)
        End If
      End If
      Return result
    End Function

    Public MustOverride ReadOnly Property ValueType As Type
#End Region

  End Class

End Namespace
