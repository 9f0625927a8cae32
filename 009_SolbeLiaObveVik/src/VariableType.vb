' Abstract base for the kinds of variable, each wrapping one XML element and tied to the
' `VariableSection` that owns it. `Parse` chooses the concrete subclass from the element's local
' name. Attribute access is redirected to the enclosing `FileBasedFeatureSection` when the
' variable, or the feature that created it, sits under one; otherwise it reads and writes the
' element directly. Changes to the element raise `OnElementChanged` for subclasses to react to.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class VariableType

#Region "Constructors"

        ''' <summary>
        ''' Called from the public constructor while the base class is still being built, so an
        ''' override cannot rely on its own subclass's fields or on `Variable`, which is not yet
        ''' set.
        ''' </summary>
        Friend MustOverride Function CreateElement() As XElement

        ''' <summary>
        ''' Used when parsing: the existing element is wrapped, not recreated.
        ''' </summary>
        Protected Sub New(e As XElement, section As VariableSection)
            _element = e
            _section = section
        End Sub

        Public Sub New(section As VariableSection)
            _element = CreateElement()
            _section = section
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Declared `WithEvents` so the `Changed` handler below is wired to this element, and
        ''' `Changed` also fires for changes to its attributes and descendants.
        ''' </summary>
        Private WithEvents _element As XElement
        Friend ReadOnly Property Element As XElement
            Get
                Return _element
            End Get
        End Property

        Public ReadOnly Property Variable As VariableSection
            Get
                Return _section
            End Get
        End Property

#End Region

#Region "Functions"

        Protected Sub AddDefaultValue(typeElement As XElement)
        End Sub

        Friend Shared Function Parse(e As XElement, s As VariableSection) As VariableType
            ' Only the local name is matched, so the element's namespace plays no part. For
            ' example, an element named "DateTime" becomes a `DateVariableType`.
            Select Case e.Name.LocalName
                Case "Text"
                    Return New TextVariableType(e, s)
                Case "List"
                    Return New ListVariableType(e, s)
                Case "Toggle"
                    Return New ToggleVariableType(e, s)
                Case "User"
                    Return New UserVariableType(e, s)
                Case "NumberSequence"
                    Return New NumberSequenceVariableType(e, s)
                Case "Color"
                    Return New ColorVariableType(e, s)
                Case "DateTime"
                    Return New DateVariableType(e, s)
                Case "DimensionLink"
                    Return New DimensionLinkVariableType(e, s)
                Case "Format"
                    Return New FormatVariableType(e, s)
                Case "Selector"
                    Return New SelectorVariableType(e, s)
                Case "Command"
                    Return New CommandVariableType(e, s)
                Case Else
                    ' Any other name is rejected rather than producing a partial variable.
                    Throw New ArgumentException($"Invalid variable type: {e.Name.LocalName}")
            End Select
        End Function

        ''' <summary>
        ''' Empty by default; subclasses override it to respond to edits of the element.
        ''' </summary>
        Protected Overridable Sub OnElementChanged(sender As Object, e As XObjectChangeEventArgs) Handles _element.Changed

        End Sub

        ''' <summary>
        ''' Subclasses can override this to add their own references, for example by extending the
        ''' list built here.
        ''' </summary>
        Friend Overridable Function GetReferences() As IEnumerable(Of ProfileSectionReference)
            Dim l As New List(Of ProfileSectionReference)
            l.AddRange(ProfileSectionReference.Create(_section, Me))
            Return l
        End Function

#Region "Feature Data"

        ''' <summary>
        ''' If the variable was created by a feature, the lookup starts from that feature. Inside a
        ''' FileBasedFeatureSection, reads and writes go through that section, keyed by the variable
        ''' and attribute name. Otherwise the attribute on the given element, or on Element when none
        ''' is given, is used directly.
        ''' </summary>
        Protected Default Property AttributeValue(attributeName As String, Optional element As XElement = Nothing) As String
            Get
                Dim o As ProfileSection = Variable
                ' A feature-created variable is looked up from its creating feature, so the
                ' file-based section above that feature governs it.
                If o.CreatedByFeature IsNot Nothing Then
                    o = o.CreatedByFeature
                End If
                Dim f As FileBasedFeatureSection = o.FindParent(Of FileBasedFeatureSection)
                If f Is Nothing Then
                    ' Only this direct path falls back to the own element.
                    If element Is Nothing Then element = _element
                    Dim a As XAttribute = element.Attribute(attributeName)
                    If a Is Nothing Then
                        Return String.Empty
                    End If
                    Return a.Value
                Else
                    ' The feature section is keyed by the owning variable, not by the start point
                    ' `o`, and receives the element argument unchanged, possibly `Nothing`.
                    Return f(Variable, attributeName, element)
                End If
            End Get
            Set(value As String)
                Dim o As ProfileSection = Variable
                If o.CreatedByFeature IsNot Nothing Then
                    o = o.CreatedByFeature
                End If
                Dim f As FileBasedFeatureSection = o.FindParent(Of FileBasedFeatureSection)
                If f Is Nothing Then
                    If element Is Nothing Then element = _element
                    Dim a As XAttribute = element.Attribute(attributeName)
                    If a Is Nothing Then
                        ' A missing attribute is created on first write; an existing one is
                        ' overwritten in place.
                        element.Add(New XAttribute(attributeName, value))
                    Else
                        a.Value = value
                    End If
                Else
                    ' The write goes to the feature section with the same key as the getter, so a
                    ' value written here reads back through the same path.
                    f(Variable, attributeName, element) = value
                End If
            End Set
        End Property

#End Region

#End Region
    End Class
End Namespace
