' Backs a profile section with a LINQ to XML element and stores its settings either as attributes
' on that element or as AttributeValue override records kept on another section's element. The
' one-argument indexer decides where a value lives. A built-in section under a parent is routed to
' its user-defined ancestor, or to the feature that created that ancestor. A section under a
' file-based feature is routed to that feature. Both routes end in the two-argument indexer, which
' keys records by section reference and attribute name. Cloning and clipboard serialization work
' on copies of the element, and GenerateNewIds rewrites Ids and the attributes that mention them
' so copies don't share Ids with their source.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Linq
Imports System.Text.RegularExpressions
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Partial Public MustInherit Class XmlElementSectionBase
    Inherits ProfileSection

    ''' <summary>
    ''' Fixed for the life of the instance, so every attribute read or write below changes this same
    ''' element in place.
    ''' </summary>
    Private ReadOnly _element As XElement
    ''' <summary>
    ''' Created lazily by Id for a built-in section with no parent, so repeated reads of Id on one
    ''' instance give the same value.
    ''' </summary>
    Private _tempId As Guid

    Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)

        ' GetSectionElement passes Nothing through for a missing serialized section, which makes
        ' the next constructor build a fresh element with CreateElement.
        Me.New(parent, GetSectionElement(serializedSection))

    End Sub

    Protected Shared Function GetSectionElement(serializedSection As SerializedProfileSection) As XElement

        Return If(serializedSection Is Nothing, Nothing, serializedSection.SectionElement)

    End Function

    Protected Sub New(e As XElement)

        ' Sets the element but does not set the parent section
        _element = e

    End Sub

    Protected Sub New(parent As ProfileSection, e As XElement)

        MyBase.New(parent)

        _element = e

        If _element Is Nothing Then

            _element = CreateElement()

        End If

    End Sub

    Protected Sub New()

        _element = CreateElement()

        ' When CreateElement gives nothing, a built-in section falls back to an empty element
        ' named after its runtime type, with no namespace.
        If _element Is Nothing AndAlso IsBuiltinSection Then

            _element = New XElement(Me.GetType().Name)

        End If

    End Sub

    Protected Friend ReadOnly Property Element() As XElement

        Get

            Return _element

        End Get

    End Property

    Public Overrides ReadOnly Property Id() As String

        Get

            ' Built-in sections don't read an Id attribute. Nested ones derive their Id from the
            ' type name and the parent Id, so a copied sub-section gets its new parent's Id. For
            ' example, TypeName Foo under parent P1 gives Foo@P1.
            If Me.IsBuiltinSection Then

                If Me.Parent Is Nothing Then

                    If _tempId.Equals(Guid.Empty) Then _tempId = Guid.NewGuid()

                    Return _tempId.ToString()

                Else

                    ' Make sure that copy/paste sub-sections don't have the same Id as the sub-section they were copied from.
                    Return String.Format("{0}@{1}", Me.TypeName, Me.Parent.Id)

                End If

            Else

                ' An absent or empty Id attribute falls back to the base class Id.
                If Element Is Nothing OrElse String.IsNullOrEmpty(Element.@Id) Then Return MyBase.Id

                Return Element.@Id

            End If

        End Get

    End Property

    Protected Overrides Sub SetId(overrideId As String)

        ' Overwrites the value of an existing Id attribute; the attribute is not created here.
        Me.Element.Attribute("Id").Value = overrideId

    End Sub

    ''' <summary>
    ''' Override records live as AttributeValue children of this section's element and are matched
    ''' on SectionRef and AttributeName. The getter prefers a record and otherwise reads the
    ''' attribute from element, or from the section's own element, returning an empty string when
    ''' the attribute is absent.
    ''' </summary>
    Default Friend Overloads Property AttributeValue(section As XmlElementSectionBase, attributeName As String, Optional element As XElement = Nothing) As String

        Get

            Dim sectionRef = section.Id

            ' Keeps everything before the last @, so a built-in Id Foo@P1 becomes Foo and A@B@P
            ' becomes A@B. The parent part is dropped, so the record matches under whichever
            ' parent the section sits.
            If section.IsBuiltinSection AndAlso sectionRef.Contains("@") Then sectionRef = sectionRef.Substring(0, sectionRef.LastIndexOf("@"))

            ' First check if there's a AttributeValue element pointing to the attribute
            Dim val =
                From e In
                     Me.Element.Elements(
                                          XName.Get("AttributeValue",
                                                    "http://www.solbelia.com/" & "Schemas/ObveVik/Profile.6.0.0.xsd"))
                Where
                    e.@SectionRef = sectionRef And
                    e.@AttributeName = attributeName
                Select e

            ' When several records match, only the first is used.
            If val.Count() > 0 Then

                Return val.First().@Value

            Else

                If element Is Nothing Then

                    element = section.Element

                End If

                Dim attr As XAttribute = element.Attribute(attributeName)

                If attr Is Nothing Then

                    Return String.Empty

                Else

                    Return attr.Value

                End If

            End If

        End Get

        Set(value As String)

            Dim sectionRef = section.Id

            If section.IsBuiltinSection AndAlso sectionRef.Contains("@") Then sectionRef = sectionRef.Substring(0, sectionRef.LastIndexOf("@"))

            ' First check if there's a AttributeValue element pointing to the attribute
            Dim val =
                From e In
                     Me.Element.Elements(
                                          XName.Get("AttributeValue",
                                                    "http://www.solbelia.com/" & "Schemas/ObveVik/Profile.6.0.0.xsd"))
                Where
                    e.@SectionRef = sectionRef And
                    e.@AttributeName = attributeName
                Select e

            ' An existing record is updated. Otherwise a new record is added only when the value
            ' differs from the attribute on the target element or that attribute is absent, so
            ' writing back an unchanged value adds no record.
            If val.Count() > 0 Then

                val.First().@Value = value

            Else

                If element Is Nothing Then

                    element = section.Element

                End If

                Dim attr As XAttribute = element.Attribute(attributeName)

                If attr Is Nothing OrElse attr.Value <> value Then

                    Me.Element.Add(<cw:AttributeValue SectionRef=<%= sectionRef %> AttributeName=<%= attributeName %> Value=<%= value %>/>)

                End If

            End If

        End Set

    End Property

    ''' <summary>
    ''' Picks the section that owns the value before reading or writing. A built-in section with a
    ''' parent moves to the result of FindParent for UserDefinedProfileSection, and then to its
    ''' CreatedByFeature if it has one. A FileBasedFeatureSection found above that section takes
    ''' over through its two-argument indexer.
    ''' </summary>
    Default Friend Overrides Property AttributeValue(attributeName As String, Optional element As XElement = Nothing) As String
        Get

            Dim section As XmlElementSectionBase = Me

            If section.Parent IsNot Nothing AndAlso section.IsBuiltinSection Then

                ' If this is a extension-mode section and a builtin section
                ' then relocating to the closest parent user-defined section
                section = section.FindParent(Of UserDefinedProfileSection)()

            End If

            If section.CreatedByFeature IsNot Nothing Then

                section = section.CreatedByFeature

            End If

            Dim fileBasedFeature = section.FindParent(Of FileBasedFeatureSection)()

            If fileBasedFeature Is Nothing Then

                ' With no file-based feature, a built-in section still stores its value as an
                ' override record on the chosen section, not as an attribute of its own element.
                If Me.IsBuiltinSection Then

                    Return section.AttributeValue(Me, attributeName)

                Else

                    If element Is Nothing Then

                        element = _element

                    End If

                    Dim attr As XAttribute = element.Attribute(attributeName)

                    If attr Is Nothing Then

                        Return String.Empty

                    Else

                        Return attr.Value

                    End If

                End If

            Else

                ' The caller's element is passed on, so the feature can read from an element other
                ' than this section's own.
                Return fileBasedFeature.AttributeValue(Me, attributeName, element)

            End If


        End Get
        Set(value As String)

            Dim section As XmlElementSectionBase = Me

            If section.Parent IsNot Nothing AndAlso section.IsBuiltinSection Then

                ' If this is a extension-mode section and a builtin section
                ' then relocating to the closest parent user-defined section
                section = section.FindParent(Of UserDefinedProfileSection)()

            End If

            If section.CreatedByFeature IsNot Nothing Then

                section = section.CreatedByFeature

            End If

            Dim fileBasedFeature As FileBasedFeatureSection = section.FindParent(Of FileBasedFeatureSection)()

            If fileBasedFeature Is Nothing Then

                If Me.IsBuiltinSection Then

                    section.AttributeValue(Me, attributeName) = value

                Else

                    If element Is Nothing Then

                        element = _element

                    End If

                    Dim attr As XAttribute = element.Attribute(attributeName)

                    ' Setting null or an empty string removes the attribute, and an absent
                    ' attribute is not created for an empty value. An empty value and a missing
                    ' one therefore look the same to the getter.
                    If attr Is Nothing Then

                        If Not String.IsNullOrEmpty(value) Then

                            element.Add(New XAttribute(attributeName, value))

                        End If

                    Else

                        If String.IsNullOrEmpty(value) Then

                            attr.Remove()

                        Else

                            attr.Value = value

                        End If

                    End If

                End If

            Else

                fileBasedFeature.AttributeValue(Me, attributeName, element) = value

            End If

        End Set
    End Property

    ''' <summary>
    ''' Walks this element and all its descendants depth-first. It collects the value of every
    ''' attribute that has no namespace and whose name ends in Ref. Each value is kept once, in the
    ''' order it is first seen.
    ''' </summary>
    Public Function ResolveAffectingSectionIds() As IEnumerable(Of String)

        Dim result = New List(Of String)()

        Dim iterateElements As Action(Of XElement)

        iterateElements =
            Sub(e)

                For Each attr As XAttribute In e.Attributes()

                    If attr.Name.Namespace = XNamespace.None AndAlso attr.Name.LocalName.EndsWith("Ref") AndAlso Not result.Contains(attr.Value) Then result.Add(attr.Value)

                Next

                For Each e2 In e.Elements()

                    iterateElements(e2)

                Next

            End Sub

        iterateElements(Element)

        Return result

    End Function

    Friend Overridable Function GetElementToSerialize() As XElement


        ' Returns a deep copy, so callers can change or re-parent the result without touching the
        ' live element.
        Return New XElement(Element)

    End Function

    ''' <summary>
    ''' Wraps a copy of the section in a ClipboardData element with the runtime type's full name.
    ''' For each section visited by EnumerateChildren that has a CreatedByFeature, that feature's
    ''' element is added under ExternalReferences. LINQ to XML copies elements that already have a
    ''' parent when they are embedded, so the features' own elements stay where they are.
    ''' </summary>
    Public Overridable Function SerializeToString() As String

        Dim parentReferences As New List(Of XElement)()

        Dim childReferences As List(Of XElement) = New List(Of XElement)()
        Me.EnumerateChildren(Sub(s) If s.CreatedByFeature IsNot Nothing Then parentReferences.Add(s.CreatedByFeature.Element))

        Dim element = <cw:ClipboardData SectionTypeName=<%= Me.GetType.FullName %>>
                          <cw:Section><%= Me.GetElementToSerialize() %></cw:Section>
                          <cw:ExternalReferences><%= parentReferences %></cw:ExternalReferences>
                      </cw:ClipboardData>

        Return element.ToString()

    End Function

    ''' <summary>
    ''' Defaults to the section's own element; derived types can point children at a nested element
    ''' instead.
    ''' </summary>
    Protected Overridable ReadOnly Property ChildrenContainerElement() As XElement
        Get

            Return Element

        End Get
    End Property

    ''' <summary>
    ''' Built once on first use and shared by all instances. It matches GUID-shaped tokens
    ''' (8-4-4-4-12 word characters) or word runs ending in a digit, which are the token shapes
    ''' treated as possible Id references.
    ''' </summary>
    Private Shared _attributeValueRegex As Regex

    ''' <summary>
    ''' Runs in two passes. The first pass looks only at elements in the four listed namespaces. It
    ''' records each non-empty Id attribute by its old value, and indexes every other attribute
    ''' under each token the regex finds in it. The second pass gives each Id a new value from
    ''' generateId, by default a new Guid. It then replaces each old Id with the new one inside the
    ''' attributes that mention it.
    ''' </summary>
    Public Shared Sub GenerateNewIds(element As XElement, Optional generateId As Func(Of String, String) = Nothing)

        If _attributeValueRegex Is Nothing Then

            _attributeValueRegex = New Regex("\w{8}-(\w{4}-){3}\w{12}|\w+\d+")

        End If

        If generateId Is Nothing Then generateId = Function(oldId As String) Guid.NewGuid().ToString()

        Dim namespaces As List(Of XNamespace) = New List(Of XNamespace)({XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"),
                                   XNamespace.Get("http://www.solbelia.com/Schemas/Generic.1.1.0.xsd"),
                                   XNamespace.Get("http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd"),
                                    XNamespace.Get("http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd")})

        ' Dictionary of old ID to attribute
        Dim oldIdToAttribute As Dictionary(Of String, XAttribute) = New Dictionary(Of String, XAttribute)()

        ' Dictionary of old ID to list of attributes that have references to the old ID.
        Dim oldIdReferencesToAttributes As New Dictionary(Of String, List(Of XAttribute))()

        For Each e In element.DescendantsAndSelf()

            ' If element's namespace is list of namespaces that we know how to process.
            If namespaces.Contains(e.Name.Namespace) Then

                For Each attr In e.Attributes()

                    ' Two elements with the same non-empty Id make Dictionary.Add throw an
                    ' ArgumentException. An empty Id falls to the else branch, where the regex
                    ' finds nothing.
                    If attr.Name.LocalName.Equals("Id") And Not String.IsNullOrEmpty(attr.Value) Then

                        ' Add value of Id attribute to key of oldIdToAttribute dictionary.
                        oldIdToAttribute.Add(attr.Value, attr)

                    Else

                        ' Find all matches of old id.
                        Dim matches = _attributeValueRegex.Matches(attr.Value)

                        For Each m As Match In matches

                            If Not oldIdReferencesToAttributes.ContainsKey(m.Value) Then

                                oldIdReferencesToAttributes(m.Value) = New List(Of XAttribute)()

                            End If

                            oldIdReferencesToAttributes(m.Value).Add(attr)

                        Next

                    End If

                Next

            End If

        Next

        ' Create new id for each old id and assign to the id attribute.
        For Each attr In oldIdToAttribute.Values

            ' Ids must be renamed before references are rewritten, because the next loop reads the
            ' new value through the same attribute, still keyed by its old value.
            attr.Value = generateId(attr.Value)

        Next


        ' Replace old ids with the new ones
        For Each oldId In oldIdReferencesToAttributes.Keys

            ' Only tokens that were an Id inside this element are replaced. For example, Id Sec1
            ' and ParentRef Sec1 both become the new Guid, while a ParentRef pointing outside the
            ' element is left alone. An Id the regex can't match, such as one with no digit and no
            ' GUID shape, is renamed but its references are not.
            If oldIdToAttribute.ContainsKey(oldId) Then

                Dim newId As String = oldIdToAttribute(oldId).Value

                For Each a In oldIdReferencesToAttributes(oldId)

                    a.Value = a.Value.Replace(oldId, newId)

                Next

            End If

        Next

    End Sub

    Public Overrides Function Clone() As ProfileSection

        ' Works on a copy with fresh Ids, so the clone and the original never share Ids.
        Dim element As XElement = New XElement(Me.Element)

        GenerateNewIds(element)

        Dim flags As System.Reflection.BindingFlags = System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic

        ' Looks for an instance constructor of any visibility that takes a single XElement. That
        ' constructor leaves the clone without a parent.
        Dim constructor As System.Reflection.ConstructorInfo = Me.GetType().GetConstructor(flags, Nothing, New Type() {GetType(XElement)}, Nothing)

        If constructor Is Nothing Then

            Throw New XElmentConstructorNotFoundException(Me.GetType())

        End If

        Dim result As ProfileSection = CType(constructor.Invoke({element}), ProfileSection)

        ' Children are built from the copied element only after construction.
        result.CreateChildren()

        Return result

    End Function

    ''' <summary>
    ''' Rewrites a legacy reference X@C, where C is the Id of a PropertiesModeSection found from
    ''' Root. The part after the last @ is swapped for that section's Classifications value. For
    ''' example, Type@PM1 with Classifications CL7 gives Type@CL7. A missing section or an empty
    ''' value returns the input unchanged, and Nothing returns Nothing.
    ''' </summary>
    Friend Overridable Function ParseLegacyParentRef(parentRef As String) As String

        If parentRef Is Nothing Then Return Nothing

        If parentRef.Contains("@") Then

            Dim index = parentRef.LastIndexOf("@"c)

            Dim classificationId = parentRef.Substring(index + 1)

            Dim parent As PropertiesModeSection = Root.FindChild(Of PropertiesModeSection)(classificationId)

            If parent IsNot Nothing Then

                Dim classificationSectionId = parent.Property("Classifications").Value

                If Not String.IsNullOrEmpty(classificationSectionId) Then

                    Return parentRef.Substring(0, index + 1) & classificationSectionId

                End If

            End If

        End If

        Return parentRef

    End Function

    Public Overridable Function CreateRequiredDependencies() As IEnumerable(Of ProfileSection)

        ' The base returns Nothing, not an empty sequence, so callers must check for Nothing
        ' before enumerating.
        Return Nothing

    End Function

End Class

End Namespace
