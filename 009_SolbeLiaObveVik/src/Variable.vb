' Defines profile sections for groups of variables and for parts of a dimension type, plus two
' lookup helpers used with a selection. VariableGroupSection turns legacy VariableDefinition child
' elements into VariableSection children and lists them through FindChildren. A new group gets an
' element with a fresh GUID Id. VariableTypeDictionary keeps a data type and a selection accessor
' per name, and Add fills both together. VariableValueDictionary maps a key to a variable id,
' reads that variable from its VariableSource selection and converts it to one fixed type, so
' VariableSource has to be assigned before values are read. DimensionTypePartSection gives
' selector and text parts a format string and an equality test based on content.
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Represents a group of variables within a custom profile.
    ''' </summary>
    <ValidChildSectionType(GetType(VariableSection))>
    Public MustInherit Class VariableGroupSection
        Inherits UserDefinedProfileSection

        ''' <summary>
        ''' The three constructors pass straight to the base class: from a parent and its serialized
        ''' form, from an existing XML element, or with no arguments; none of them does anything of
        ''' its own.
        ''' </summary>
        Protected Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Can be overidden in derived class to perform custom parsing.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            ' Only direct children named VariableDefinition in the variable-definition schema
            ' namespace are passed on, each as a VariableSection, with a label built from
            ' DisplayName: a group shown as Inputs gives "Variables for Inputs". This group's
            ' legacy parsing runs first and the base class's runs after it.
            ParseLegacyData(Of VariableSection)(Element.Elements(XName.Get("VariableDefinition", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")), $"Variables for {Me.DisplayName}", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        ''' <summary>
        ''' Gets the variables inside this group.
        ''' </summary>
        ''' <value>
        ''' An <see cref="IEnumerable(Of VariableSection)"/> that enumerates the variables.
        ''' </value>
        Public ReadOnly Property Variables() As IEnumerable(Of VariableSection)
            Get
                ' Each read makes a new FindChildren call and nothing is cached here, so the
                ' result reflects the children present when it is enumerated.
                Return Me.FindChildren(Of VariableSection)(Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the section.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            ' Each call makes a fresh GUID string for Id, so groups created this way get distinct
            ' Ids; the element starts with no children.
            Return <var:VariableDefinitionGroup Id=<%= System.Guid.NewGuid().ToString() %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"/>
        End Function

        Protected Overrides Function GetTypeForTypeName() As System.Type
            ' Returns the abstract VariableGroupSection itself rather than the runtime type, so
            ' derived classes report this type unless they override it again.
            Return GetType(VariableGroupSection)
        End Function
    End Class

    ''' <summary>
    ''' Holds two dictionaries keyed by the same variable names: one gives a name's data type and
    ''' the other gives a function that reads that variable from a selection.
    ''' </summary>
    Public Class VariableTypeDictionary
        Private ReadOnly _dataTypes As Dictionary(Of String, Type) = New Dictionary(Of String, Type)()
        Private ReadOnly _accessors As Dictionary(Of String, Func(Of ISelection, Object)) = New Dictionary(Of String, Func(Of ISelection, Object))()

        ''' <summary>
        ''' Assigns through the indexer, so a name that is already present has its type and accessor
        ''' replaced together and no exception is thrown.
        ''' </summary>
        Public Sub Add(ByVal name As String, ByVal dataType As Type, ByVal accessor As Func(Of ISelection, Object))
            _dataTypes(name) = dataType
            _accessors(name) = accessor
        End Sub

        ''' <summary>
        ''' Returns the inner dictionary itself, not a copy, so changes made through it affect this
        ''' instance and do not touch the accessor table.
        ''' </summary>
        Public ReadOnly Property DataTypes() As IDictionary(Of String, Type)
            Get
                Return _dataTypes
            End Get
        End Property

        ''' <summary>
        ''' Throws KeyNotFoundException for a name that was never added with Add.
        ''' </summary>
        Default Public ReadOnly Property Accessor(ByVal key As String) As Func(Of ISelection, Object)
            Get
                Return _accessors(key)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Presents variable values through IDictionary; only the indexer getter reads data, and values
    ''' come from the current VariableSource selection at the moment of each read.
    ''' </summary>
    Public Class VariableValueDictionary
        Implements IDictionary

        Private ReadOnly _valueType As Type
        Private ReadOnly _variableIds As Dictionary(Of String, String)
        Private _variableSource As ISelection

        ''' <summary>
        ''' Keeps the caller's id map itself rather than a copy, so keys added to it later can be
        ''' looked up.
        ''' </summary>
        Friend Sub New(ByVal valueType As Type, ByVal variableIds As Dictionary(Of String, String))
            _variableIds = variableIds
            _valueType = valueType
        End Sub

        ''' <summary>
        ''' Starts as Nothing; the indexer calls VariableValue on it for any known key, so it must
        ''' be set first. Assigning another selection makes the same keys read from that selection.
        ''' </summary>
        Friend Property VariableSource() As ISelection
            Get
                Return _variableSource
            End Get
            Set(ByVal value As ISelection)
                _variableSource = value
            End Set
        End Property

        Default Public Property Item(ByVal key As Object) As Object Implements IDictionary.Item
            Get
                ' The key is converted with CStr, mapped to a variable id, read from the selection
                ' and converted to the value type with the invariant culture. For example, with
                ' "Width" mapped to "v1", a Double value type and a raw value "2.5", the result is
                ' 2.5 on any machine culture. An unknown key gives Nothing, and a raw value that
                ' cannot convert, such as "abc" to Double, throws FormatException.
                If _variableIds.ContainsKey(CStr(key)) Then
                    Return Convert.ChangeType(_variableSource.VariableValue(_variableIds(CStr(key))), _valueType, System.Globalization.CultureInfo.InvariantCulture)
                End If
                Return Nothing
            End Get
            Set(ByVal value As Object)
                Throw New System.NotImplementedException()
            End Set
        End Property

        Public ReadOnly Property Keys() As ICollection Implements IDictionary.Keys
            Get
                Throw New System.NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Values() As ICollection Implements IDictionary.Values
            Get
                Throw New System.NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property IsReadOnly() As Boolean Implements IDictionary.IsReadOnly
            Get
                Throw New System.NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property IsFixedSize() As Boolean Implements IDictionary.IsFixedSize
            Get
                Throw New System.NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                Throw New System.NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                Throw New System.NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                Throw New System.NotImplementedException()
            End Get
        End Property

        Public Sub Add(ByVal key As Object, ByVal value As Object) Implements IDictionary.Add
            Throw New System.NotImplementedException()
        End Sub

        Public Sub Clear() Implements IDictionary.Clear
            Throw New System.NotImplementedException()
        End Sub

        Public Sub Remove(ByVal key As Object) Implements IDictionary.Remove
            Throw New System.NotImplementedException()
        End Sub

        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICollection.CopyTo
            Throw New System.NotImplementedException()
        End Sub

        Public Function Contains(ByVal key As Object) As Boolean Implements IDictionary.Contains
            Throw New System.NotImplementedException()
        End Function

        Public Function GetEnumerator() As System.Collections.IDictionaryEnumerator Implements IDictionary.GetEnumerator
            Throw New System.NotImplementedException()
        End Function

        Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
            Throw New System.NotImplementedException()
        End Function
    End Class

    Public MustInherit Class DimensionTypePartSection
        Inherits UserDefinedProfileSection

        Protected Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Friend MustOverride Function ToXmlWithoutValues() As XElement
        Friend MustOverride Function ToXmlWithValues() As XElement

        ''' <summary>
        ''' Builds a deep copy through the XElement copy constructor, so changing the result leaves
        ''' the section's own element unchanged.
        ''' </summary>
        Public Function ToXml() As XElement
            Return New XElement(Me.Element)
        End Function

        ''' <summary>
        ''' Selector parts are checked first and give their variable reference in single quotes, so
        ''' "Width" becomes 'Width'. Text parts give their Value unchanged. Any other part type
        ''' gives an empty string.
        ''' </summary>
        Public Function GetVariableFormat() As String
            Dim v As DimensionSelectorSection = TryCast(Me, DimensionSelectorSection)
            If Not v Is Nothing Then Return $"'{v.TargetVariableRef}'"

            Dim value As DimensionTextSection = TryCast(Me, DimensionTextSection)
            If Not value Is Nothing Then Return value.Value

            Return System.String.Empty
        End Function

        ''' <summary>
        ''' Compares by kind and content with ordinal string equality. Two selector parts match when
        ''' both TargetVariableRef and Name are equal, and two text parts match when their Values
        ''' are equal. Mixed kinds, other part types, or a Nothing part1 return False, so two
        ''' Nothing parts are not equal. Two Nothing strings in the same field do count as equal.
        ''' </summary>
        Public Shared Function Equals(ByVal part1 As DimensionTypePartSection, ByVal part2 As DimensionTypePartSection) As Boolean
            Dim selector1 As DimensionSelectorSection = TryCast(part1, DimensionSelectorSection)
            If Not selector1 Is Nothing Then
                Dim selector2 As DimensionSelectorSection = TryCast(part2, DimensionSelectorSection)
                If selector2 Is Nothing Then Return False
                If Not System.String.Equals(selector1.TargetVariableRef, selector2.TargetVariableRef) Then Return False
                If Not System.String.Equals(selector1.Name, selector2.Name) Then Return False
                Return True
            End If

            Dim text1 As DimensionTextSection = TryCast(part1, DimensionTextSection)
            If Not text1 Is Nothing Then
                Dim text2 As DimensionTextSection = TryCast(part2, DimensionTextSection)
                If text2 Is Nothing Then Return False
                If Not System.String.Equals(text1.Value, text2.Value) Then Return False
                Return True
            End If

            Return False
        End Function
    End Class
End Namespace
