' Stores typed profile settings as text in XML and converts them back with culture-independent
' parsing and formatting. TypedProfileSectionProperty(Of T) is the common layer: Parse turns the
' stored string into a T and Serialize turns a T back into a string, and both TypedValue and
' CachedValue pass through them. Subclasses override these hooks for enums, which have a fixed set
' of choices, and for references to other sections, which are stored by Id under an attribute name
' ending in "Ref" and resolved through the section tree.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Linq.Expressions
Imports System.Reflection


Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    Public Class TypedProfileSectionProperty(Of T)
        Inherits ProfileSectionProperty

        Friend Sub New(parent As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            MyBase.New(parent, element, propertyInfo, isNullable)
        End Sub

        Protected Overridable Function CreateDefaultValue() As T
            ' The default for an empty or missing value is a new T from its parameterless
            ' constructor, or Nothing for a Nullable(Of ...) type.
            Return Activator.CreateInstance(Of T)()
        End Function

        Protected Overridable Function Parse(value As String) As T
            Dim currentValue As T = CreateDefaultValue()
            ' A null or empty string gives the default, so an unset attribute never reaches any
            ' parser.
            If String.IsNullOrEmpty(value) Then Return currentValue
            Dim parser As Func(Of String, Object)
            ' Double gets its own parser so that a value such as "1.5" reads the same in every
            ' culture, because it uses NumberStyles.Float with the invariant culture.
            If GetType(T) Is GetType(Double) Then
                parser = Function(s)
                             Dim d As Double
                             Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d)
                             Return d
                         End Function
            Else
                ' Looks for a public static TryParse(String, ByRef T). The by-ref argument is
                ' written back into the args array, so args.Last holds the result; on failure the
                ' framework TryParse methods leave the type's default there, e.g. "abc" for
                ' Integer gives 0.
                Dim TryParseMethod = GetType(T).GetMethod("TryParse", BindingFlags.Public Or BindingFlags.Static, Nothing, New Type() {GetType(String), GetType(T).MakeByRefType}, Nothing)
                If TryParseMethod IsNot Nothing Then
                    parser = Function(s As String)
                                 Dim args = New Object() {s, currentValue}
                                 TryParseMethod.Invoke(Nothing, args)
                                 Return CType(args.Last, T)
                             End Function
                Else
                    Dim propertyNames As String() = Nothing
                    ' Types without a TryParse are stored as fields joined by ';'. For example
                    ' "Custom;827;1169;0" for PaperSize fills PaperName, Width, Height and RawKind
                    ' in that order.
                    Dim strings = value.Split(New String() {";"}, StringSplitOptions.None)
                    If GetType(T) Is GetType(PaperSize) Then
                        propertyNames = {"PaperName", "Width", "Height", "RawKind"}
                    ElseIf GetType(T) Is GetType(PaperSource) Then
                        propertyNames = {"SourceName", "RawKind"}
                    ElseIf GetType(T) Is GetType(Margins) Then
                        Dim s = value
                        If s.Contains(";") Then
                            ' Semicolons become commas before MarginsConverter reads the text, so
                            ' "100;100;50;50" and "100,100,50,50" give the same Margins.
                            s = s.Replace(";"c, ","c)
                        End If
                        Dim marginsConverter As New MarginsConverter
                        Try
                            currentValue = CType(marginsConverter.ConvertFromString(Nothing, CultureInfo.InvariantCulture, s), T)
                        Catch ex As Exception
                            Throw New ValueParseException(String.Format("Could not parse value '{0}' of type '{1}': {2}", value, GetType(T).Name, ex.Message), ex)
                        End Try
                        Return currentValue
                    End If
                    If propertyNames IsNot Nothing And strings IsNot Nothing Then
                        ' The number of ';' parts must equal the number of mapped property names.
                        ' Each part is converted to that property's type with the invariant
                        ' culture and set on the default instance made above.
                        If strings.Count = propertyNames.Count Then
                            Try
                                For i = 0 To propertyNames.Count - 1
                                    Dim pi = GetType(T).GetProperty(propertyNames(i))
                                    Dim toSet = Convert.ChangeType(strings(i), pi.PropertyType, CultureInfo.InvariantCulture)
                                    GetType(T).GetProperty(propertyNames(i)).SetValue(currentValue, toSet)
                                Next
                            Catch ex As Exception
                                Throw New ValueParseException(String.Format("Could not parse value '{0}' of type '{1}': {2}", value, GetType(T).Name, ex.Message), ex)
                            End Try
                        Else
                            Throw New ValueParseException($"Could not parse value '{value}' of type '{GetType(T).Name}'. Value count does not match parsed property count.")
                        End If
                    Else
                        Throw New ValueParseException($"Could not parse value '{value}' of type '{GetType(T).Name}'. Parser not available for type.")
                    End If

                    Return currentValue
                End If
            End If

            Return CType(parser(value), T)
        End Function

        Protected Overridable Function Serialize(value As T) As String
            If value Is Nothing Then
                Return String.Empty
            Else
                ' Formats with T's public ToString(IFormatProvider) and the invariant culture, so
                ' Parse can read the stored text back the same way whatever the current culture
                ' is.
                Return CStr(GetType(T).GetMethod("ToString", BindingFlags.Instance Or BindingFlags.Public, Nothing, New Type() {GetType(IFormatProvider)}, Nothing).Invoke(value, New Object() {CultureInfo.InvariantCulture}))
            End If
        End Function

        Public Overridable Property TypedValue As T
            Get
                ' Parses the stored text on every read, so edits made directly to Value show up at
                ' once; the result also refreshes the cache.
                Dim text = Value
                Dim result = Parse(text)
                _cachedValue = result
                Return result
            End Get
            Set(value As T)
                _cachedValue = value
                ' The cache takes the typed value as given, while Value stores its serialized
                ' form.
                Me.Value = Me.Serialize(value)
            End Set
        End Property

        Private _hasCacheBeenRead As Boolean = False
        Private _cachedValue As T
        Public ReadOnly Property CachedValue As T
            Get
                ' Parses the first time it is read, and again on any read while the cached value
                ' is Nothing, so a value that parses to Nothing is never held as a cached result.
                If Not _hasCacheBeenRead Or _cachedValue Is Nothing Then
                    _hasCacheBeenRead = True
                    _cachedValue = Parse(Value)
                End If
                Return _cachedValue
            End Get
        End Property


        Friend Overrides Sub CacheValue()
            MyBase.CacheValue()
            ' Clearing the flag and then reading CachedValue forces a fresh parse of whatever
            ' value the base call has just set up.
            _hasCacheBeenRead = False
            Dim cached = CachedValue
        End Sub
    End Class

    ''' <summary>
    ''' Shown as the "no value" entry in the choices for a nullable enum property, since Nothing
    ''' cannot be listed as an item.
    ''' </summary>
    Public Class NullPlaceholder
        Public Overrides Function ToString() As String
            Return "(Not selected)"
        End Function
    End Class


    Public Class ProfileSectionEnumProperty(Of T)
        Inherits TypedProfileSectionProperty(Of T)

        Friend Sub New(parent As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            MyBase.New(parent, element, propertyInfo, isNullable)
        End Sub

        Public Overrides ReadOnly Property PotentialValues As IEnumerable(Of Object)
            Get
                ' A list supplied by the owning section takes priority over the enum's own values.
                Dim v = Section.GetPotentialValuesFor(Me)
                If v IsNot Nothing Then
                    Return v
                End If

                Dim enumType = GetType(T)
                If enumType.IsGenericType AndAlso enumType.GetGenericTypeDefinition() Is GetType(Nullable(Of )) Then
                    enumType = enumType.GenericTypeArguments.First
                    Dim nullValues() As Object = {New NullPlaceholder}
                    Dim enumValues = [Enum].GetValues(enumType).Cast(Of Object)()
                    ' For Nullable(Of E) the placeholder comes first and is followed by every
                    ' value of E.
                    Return nullValues.Union(enumValues.Select(Function(v2) v2))
                Else
                    Return [Enum].GetValues(enumType).Cast(Of Object).Select(Function(v2) v2)
                End If
            End Get
        End Property

        Public Overrides Property TypedValue As T
            Get
                Return MyBase.TypedValue
            End Get
            Set(value As T)
                MyBase.TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property IsMultipleChoiceProperty As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Function Parse(value As String) As T
            Dim currentValue As T = CreateDefaultValue()
            If String.IsNullOrEmpty(value) Then Return currentValue
            Dim enumType = GetType(T)
            If enumType.IsGenericType AndAlso enumType.GetGenericTypeDefinition() Is GetType(Nullable(Of )) Then
                enumType = enumType.GenericTypeArguments.First
            End If
            Try
                ' Enum.Parse reads the member name written by Serialize and also accepts a numeric
                ' string. If the text matches nothing, the exception is swallowed and the default
                ' is returned: Nothing for a nullable enum, otherwise the zero value.
                currentValue = CType([Enum].Parse(enumType, value), T)
            Catch ex As Exception

            End Try

            Return currentValue
        End Function

        Protected Overrides Function Serialize(value As T) As String
            If value Is Nothing Then
                Return String.Empty
            Else
                Return value.ToString()
            End If
        End Function
    End Class

    Public Class ProfileSectionReferenceProperty(Of T As ProfileSection)
        Inherits TypedProfileSectionProperty(Of T)
        Friend Sub New(parent As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            MyBase.New(parent, element, propertyInfo, isNullable)
        End Sub

        Public Overrides ReadOnly Property IsProfileSectionReference As Boolean
            Get
                Return True
            End Get
        End Property


        Public Overrides ReadOnly Property ReferencedSectionType As Type
            Get
                Return GetType(T)
            End Get
        End Property

        Protected Overrides ReadOnly Property AttributeName As String
            Get
                ' The "Ref" suffix marks these attributes as references to section Ids, which is
                ' what the XML insertion code scans for.
                Return MyBase.AttributeName & "Ref"
            End Get
        End Property

        Protected Overrides Function Parse(value As String) As T
            If String.IsNullOrEmpty(value) Then Return Nothing
            ' A direct match on the stored Id under the root is tried first.
            Dim match As T = Section.Root.FindChild(Of T)(value)
            If match Is Nothing Then
                ' An unresolved value of the form "Type@parentId" is treated as a builtin-section
                ' Id. The part after the first '@' names the parent, and that parent is asked to
                ' supply the missing section; for "Print@abc" the parent looked up is "abc".
                If value.Contains("@") Then
                    Dim atIndex = value.IndexOf("@"c)
                    Dim missingReference = value.Substring(atIndex + 1)
                    Dim missingReferenceTarget = Section.Root.FindChild(missingReference, False)
                    If missingReferenceTarget Is Nothing Then
                        Return Nothing
                    End If
                    match = TryCast(missingReferenceTarget.FindMissingReference(value), T)
                    If match IsNot Nothing Then
                        ' Once found, the stored text is replaced with the section's actual Id, so
                        ' later reads resolve directly without going through the '@' lookup.
                        Value = match.Id
                    End If
                    Return match
                End If
                Return Nothing
            End If
            Return match
        End Function


        Protected Overrides Function Serialize(value As T) As String
            If value Is Nothing Then Return String.Empty
            Return value.Id
        End Function

        Protected Overrides Function CreateDefaultValue() As T
            Return Nothing
        End Function

        Public Overrides ReadOnly Property PotentialValues As IEnumerable(Of Object)
            Get
                ' The result starts as a one-element array holding Nothing, so the first choice
                ' offered is always "no reference".
                Dim result As IEnumerable(Of ProfileSection) = New ProfileSection(0) {}
                Dim defaultResult = MyBase.PotentialValues
                If defaultResult Is Nothing Then
                    Dim mySectionType = PropertyInfo.PropertyType
                    ' With no list from the section, every section in the tree whose type is this
                    ' property's declared type is offered.
                    Dim existingRoots = Section.Root.FindChildren(mySectionType)
                    result = result.Concat(existingRoots)
                Else
                    result = result.Concat(defaultResult.Cast(Of ProfileSection))
                End If

                Return result
            End Get
        End Property
    End Class

    Public Class ProfileSectionParentReferenceProperty
        Inherits ProfileSectionReferenceProperty(Of ProfileSection)
        Friend Sub New(parent As ProfileSection, element As XElement, propertyInfo As PropertyInfo, isNullable As Boolean)
            MyBase.New(parent, element, propertyInfo, isNullable)
            ' The VB field initializer for _parentTypes runs before this loop, so the list already
            ' exists. Inherited ParentSectionTypeAttribute entries on the section's type are
            ' collected as well.
            For Each a In Section.GetType.GetCustomAttributes(GetType(ParentSectionTypeAttribute), True)
                Dim attr = CType(a, ParentSectionTypeAttribute)
                _parentTypes.Add(attr.ParentSectionType)
            Next
        End Sub

        Private ReadOnly _parentTypes As New List(Of Type)

        Protected Overrides ReadOnly Property AttributeName As String
            Get
                ' The attribute name is fixed, whatever the name of the underlying property.
                Return "ParentRef"
            End Get
        End Property

        Public Overrides ReadOnly Property PotentialValues As IEnumerable(Of Object)
            Get
                ' Only the owning section supplies the choices here; no fallback search of the
                ' tree is made.
                Dim sectionPotentialValues = Section.GetPotentialValuesFor(Me)
                Return sectionPotentialValues
            End Get
        End Property
    End Class

End Namespace
