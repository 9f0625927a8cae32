' Models a dimension link type: a named, keyed and grouped section whose ordered children are text
' parts and selector parts. Parse turns stored XML into a section and attaches its parts, and
' ParseLegacyData applies the same name-to-part mapping for older data. Equals compares two types
' field by field and then part by part. ToString, ToXmlWithoutValues and ToXmlWithValues all walk
' the same child parts in order, so part order matters for display, comparison and export.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
Public Class DimensionLinkTypeSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' Creates an new instance of a <see cref="DimensionLinkTypeSection" />
    ''' </summary>
    Public Sub New(ByVal parent As VariableSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' One shared instance, returned by Parse for null or empty input; every such call gets this
    ''' same object rather than a new one.
    ''' </summary>
    Public Shared ReadOnly Property Empty As DimensionLinkTypeSection = New DimensionLinkTypeSection

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property Name As String
        Get
            Return [Property]("Name").Value
        End Get
        Set(value As String)
            [Property]("Name").Value = value
        End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property Key As String
        Get
            Return [Property]("Key").Value
        End Get
        Set(value As String)
            [Property]("Key").Value = value
        End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty>
    Public Property GroupName As String
        Get
            Return [Property]("GroupName").Value
        End Get
        Set(value As String)
            [Property]("GroupName").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Yields the child parts through FindImmediateChildren; ToString, Equals and both XML exports
    ''' rely on this order.
    ''' </summary>
    Public ReadOnly Property Parts As IEnumerable(Of DimensionTypePartSection)
        Get
            Return FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim e =
<var:DimensionLinkType Id=<%= Guid.NewGuid.ToString %>
    xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
</var:DimensionLinkType>
        Return e
    End Function

    ''' <summary>
    ''' Concatenates Name, one space, then each part's text with no separator. For example, Name
    ''' "Size" with a text part "W" and a selector named "x" gives "Size W{x}".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim builder As Text.StringBuilder = New Text.StringBuilder()
        builder.Append(Name)
        builder.Append(" ")
        For Each currentPart As DimensionTypePartSection In Me.Parts
            builder.Append(currentPart.ToString())
        Next

        Return builder.ToString()
    End Function

    Public Shared Function Parse(ByVal value As String) As DimensionLinkTypeSection
        ' A null or empty string yields the shared Empty instance; malformed XML makes
        ' XElement.Parse throw.
        If String.IsNullOrEmpty(value) Then Return Empty

        Dim root = XElement.Parse(value)
        Dim result As New DimensionLinkTypeSection(root)

        ' Only DimensionText and DimensionSelector children become parts; any other element name
        ' leaves part as Nothing and is skipped.
        For Each e In root.Elements
            Dim part As DimensionTypePartSection = Nothing
            Select Case e.Name.LocalName
                Case "DimensionText" : part = New DimensionTextSection(e)
                Case "DimensionSelector" : part = New DimensionSelectorSection(e)
            End Select
            If part IsNot Nothing Then
                ' The part is attached before ForceParseLegacyData runs on it, so its migration
                ' happens while it already sits under the result.
                result.AddChild(part, Nothing)
                part.ForceParseLegacyData()
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Both arguments must be non-null, since their properties are read directly. Key, Name and
    ''' GroupName are compared with ordinal String.Equals, where two Nothing values count as equal,
    ''' and then parts are compared pairwise in order.
    ''' </summary>
    Public Shared Shadows Function Equals(ByVal t1 As DimensionLinkTypeSection, ByVal t2 As DimensionLinkTypeSection) As Boolean
        If Not String.Equals(t1.Key, t2.Key) Then Return False
        If Not String.Equals(t1.Name, t2.Name) Then Return False
        If Not String.Equals(t1.GroupName, t2.GroupName) Then Return False

        Dim t1Parts = t1.Parts.GetEnumerator
        Dim t2Parts = t2.Parts.GetEnumerator

        ' Walks both enumerators in step. If t2 runs out first, or still has a part after t1 ends,
        ' the lists differ, so [a,b] against [a] and [a] against [a,b] both give False.
        Do While t1Parts.MoveNext
            If Not t2Parts.MoveNext Then Return False
            If Not DimensionTypePartSection.Equals(t1Parts.Current, t2Parts.Current) Then Return False
        Loop
        If t2Parts.MoveNext Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Copies the element, drops its Id and every child element, then re-adds each part's
    ''' value-free XML and returns the result as a string.
    ''' </summary>
    Public Function ToXmlWithoutValues() As String
        Dim result As New XElement(Me.Element)
        result.Attribute("Id")?.Remove()
        result.Elements.Remove()
        For Each e In FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
            result.Add(e.ToXmlWithoutValues())
        Next
        Return result.ToString
    End Function

    ''' <summary>
    ''' Same steps as ToXmlWithoutValues, but each part keeps its value attributes, and the element
    ''' itself is returned instead of a string.
    ''' </summary>
    Public Function ToXmlWithValues() As XElement
        Dim result As New XElement(Me.Element)
        result.Elements.Remove()
        result.Attribute("Id")?.Remove()
        For Each e In FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
            result.Add(e.ToXmlWithValues())
        Next
        Return result
    End Function

    Protected Overrides Sub ParseLegacyData()
        ' Maps legacy child elements to parts using the same two names Parse accepts, returning
        ' Nothing for any other name, before the base class runs its own legacy handling.
        ParseLegacyData(Of DimensionTypePartSection)(Me.Element.Elements(),
                                                     "Type parts",
                                                     Function(e)
                                                         Select Case e.Name.LocalName
                                                             Case "DimensionText" : Return New DimensionTextSection(e)
                                                             Case "DimensionSelector" : Return New DimensionSelectorSection(e)
                                                             Case Else : Return Nothing
                                                         End Select
                                                     End Function)
        MyBase.ParseLegacyData()
    End Sub
End Class

End Namespace
