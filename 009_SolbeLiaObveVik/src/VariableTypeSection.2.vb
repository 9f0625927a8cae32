' Defines the type-specific sections for material, number-sequence, selector and text variables.
' Each one creates its own XML element with a fresh GUID Id and default attributes, and exposes
' its settings through typed profile properties. The number-sequence type also serves numbers:
' GetNextNumber builds a NumberSequenceValueProvider on demand from the chosen generator's Id and
' the parent section, caches it, and drops it whenever NumberGenerator is set. The selector type
' keeps SelectionData, Value and Expression in plain fields. The text type holds a multiline flag
' and a line count.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports System.Diagnostics
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

    <CanBeCreatedByUser(False)> <CanBeDeletedByUser(False)>
    Public Class MaterialVariableTypeSection
        Inherits VariableTypeSection

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' A new material element starts with an empty ListRef, so List is unresolved, and with
            ' DisplayColumnRef preset to "MaterialNameColumn".
            Return <var:Material Id=<%= Guid.NewGuid.ToString() %> ListRef=<%= String.Empty %> DisplayColumnRef="MaterialNameColumn"/>
        End Function

        Public ReadOnly Property ListRef As String
            Get
                ' Raw stored string of the List reference, read without resolving it to a section.
                Return Me.[Property]("List").Value
            End Get
        End Property

        <IsProfileSectionReference(GetType(ListSection))>
        Public Property List As ListSection
            Get
                Return Me.TypedProperty(Of ListSection)("List").TypedValue
            End Get
            Set(value As ListSection)
                Me.TypedProperty(Of ListSection)("List").TypedValue = value
            End Set
        End Property

    End Class

    <CanBeCreatedByUser(False)> <CanBeDeletedByUser(False)>
    Public Class NumberSequenceVariableTypeSection
        Inherits VariableTypeSection
        Implements INumberSequenceDefaultValueProvider

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Cached provider that CreateProvider writes and the NumberGenerator setter clears; these
        ''' are its only two writers, so it stays in step with the current generator.
        ''' </summary>
        Private _valueProvider As NumberSequenceValueProvider

        Private Sub CreateProvider()
            Using New TraceCategory
                ' This only writes a trace message and raises no exception, and because the field
                ' stays Nothing, each later GetNextNumber call tries again.
                If Me.Parent Is Nothing Then
                    Trace.WriteLine("Failed to create number provider. Parent section is null.")
                    Exit Sub
                End If
                ' With no generator chosen, a provider is still built, but it gets an empty
                ' generator Id.
                Dim generatorId As String = String.Empty
                Dim generator As NumberGeneratorSectionBase = Me.NumberGenerator
                If generator IsNot Nothing Then
                    generatorId = generator.Id
                End If
                ' The generator Id is captured here. Setting NumberGenerator drops the cached
                ' provider, so the next request builds one with the new generator Id.
                Me._valueProvider = New NumberSequenceValueProvider(generatorId, Me.Parent)
            End Using
        End Sub

        Public Sub New()
        End Sub

        Public ReadOnly Property NumberGeneratorRef As String
            Get
                ' Raw stored string of the generator reference, read without resolving it to a
                ' section.
                Return Me.[Property]("NumberGenerator").Value
            End Get
        End Property

        <IsProfileSectionReference(GetType(NumberGeneratorSectionBase))>
        <Category("Behavior")>
        Public Property NumberGenerator As NumberGeneratorSectionBase
            Get
                Return Me.TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue
            End Get
            Set(value As NumberGeneratorSectionBase)
                Me.TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue = value
                Me._valueProvider = Nothing
            End Set
        End Property

        <IsEditableProperty()>
        <Category("Behavior")>
        Public Property GenerateOnSaveAs As Boolean
            Get
                ' This class only stores the flag and does not consult it in GetNextNumber.
                Return Me.TypedProperty(Of Boolean)("GenerateOnSaveAs").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("GenerateOnSaveAs").TypedValue = value
            End Set
        End Property

        Public Function GetNextNumber() As String Implements INumberSequenceDefaultValueProvider.GetNextNumber
            ' Created lazily on first request and then kept until NumberGenerator is set again.
            If _valueProvider Is Nothing Then
                CreateProvider()
            End If
            ' Without a parent no provider is made, and there is no number.
            If _valueProvider Is Nothing Then Return Nothing
            Return _valueProvider.GetNextNumber()
        End Function

        Protected Overrides Function CreateElement() As XElement
            Return <var:NumberSequence Id=<%= Guid.NewGuid.ToString() %>/>
        End Function

    End Class

    <CanBeCreatedByUser(False)> <CanBeDeletedByUser(False)>
    Partial Public Class SelectorVariableTypeSection
        Inherits VariableTypeSection

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <Category("Behavior")> <IsEditableProperty>
        Public Property TargetType As SelectorVariableTargetType
            Get
                Return Me.TypedProperty(Of SelectorVariableTargetType)("TargetType").TypedValue
            End Get
            Set(value As SelectorVariableTargetType)
                Me.TypedProperty(Of SelectorVariableTargetType)("TargetType").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' A new selector element starts with empty TargetType and Group and with GroupIndex
            ' "0".
            Return <var:Selector Id=<%= Guid.NewGuid.ToString() %> TargetType="" Group="" GroupIndex="0"/>
        End Function

        ''' <summary>
        ''' These three values live in fields rather than typed profile properties, so unlike
        ''' TargetType these accessors neither read nor write the section's element.
        ''' </summary>
        Public Property SelectionData As String
            Get
                Return _selectionData
            End Get
            Set(value As String)
                _selectionData = value
            End Set
        End Property

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(newValue As String)
                _value = newValue
            End Set
        End Property

        Public Property Expression As String
            Get
                Return _expression
            End Get
            Set(value As String)
                _expression = value
            End Set
        End Property

    End Class

    <CanBeCreatedByUser(False)> <CanBeDeletedByUser(False)>
    Public Class TextVariableTypeSection
        Inherits VariableTypeSection

        Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' IsMultiline is written with the invariant culture so the stored text does not depend
            ' on the current culture, and Lines starts at 1.
            Return <var:Text Id=<%= Guid.NewGuid.ToString() %> IsMultiline=<%= False.ToString(System.Globalization.CultureInfo.InvariantCulture) %> Lines="1"/>
        End Function

        <Category("Behavior")> <IsEditableProperty>
        Public Property IsMultiline As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IsMultiline").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("IsMultiline").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' The line count and the multiline flag are independent, and nothing here ties Lines to
        ''' IsMultiline.
        ''' </summary>
        <IsEditableProperty()>
        <Category("Behavior")>
        Public Property Lines As Integer
            Get
                Return Me.TypedProperty(Of Integer)("Lines").TypedValue
            End Get
            Set(value As Integer)
                Me.TypedProperty(Of Integer)("Lines").TypedValue = value
            End Set
        End Property

    End Class

End Namespace
