' Describes a dimension link type: a name, key and group stored as properties, plus an ordered
' list of child parts that are either text or selector sections. Parse builds one from an XML
' string by wrapping the root element and attaching a child section for each recognised element
' name, then forcing that child to parse its legacy data. Equals compares the three properties and
' then the parts pairwise in order, while EqualsInVariableFormat compares only the joined variable
' format of the parts, ignoring case. Both export methods copy the element, drop its Id and
' rebuild the children from each part's own export.
Imports System.Text
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class DimensionLinkTypeSection
    Inherits UserDefinedProfileSection

    ''' <summary>
    ''' Has an empty section
    ''' </summary>
    Shared _empty As New DimensionLinkTypeSection

    Public Shared ReadOnly Property Empty As DimensionLinkTypeSection
        Get
            Return _empty
        End Get
    End Property


#Region "Constructor"

    Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

#End Region

#Region "Properties"

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Name As String
        Get
            Return [Property]("Name").Value
        End Get
        Set(ByVal value As String)
            [Property]("Name").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Key As String
        Get
            Return [Property]("Key").Value
        End Get
        Set(ByVal value As String)
            [Property]("Key").Value = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property GroupName As String
        Get
            Return [Property]("GroupName").Value
        End Get
        Set(ByVal value As String)
            [Property]("GroupName").Value = value
        End Set
    End Property


    Public ReadOnly Property Parts As IEnumerable(Of DimensionTypePartSection)
        Get
            ' The order of these immediate children is the order that ToString, GetVaribleFormat,
            ' Equals and both exports walk.
            Return FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
        End Get
    End Property

#End Region

#Region "Methods (3)"

    ' Protected Methods (1) 

    Protected Overrides Function CreateElement() As XElement
        ' Each new element gets a fresh GUID as Id, and both export methods remove it, so exported
        ' XML never differs by Id.
        Dim result As XElement = <var:DimensionLinkType Id=<%= Guid.NewGuid.ToString %>/>

        Return result
    End Function

    ' Public Methods (7) 

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        ' Parts are appended with no separator: a type named "Size" with a text part "W" and a
        ' selector named "x" gives "Size W{x}".
        sb.Append(Me.Name)
        sb.Append(" ")

        For Each p As DimensionTypePartSection In Parts
            sb.Append(p.ToString)
        Next
        Return sb.ToString
    End Function

#Region "ToXml Methods"

    ''' <summary>
    ''' Create Sample Section
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Shared Function Parse(ByVal value As String) As DimensionLinkTypeSection
        ' Null or empty input yields the shared Empty rather than a new section; malformed XML is
        ' left to XElement.Parse, which throws.
        If String.IsNullOrEmpty(value) Then Return Empty

        Dim element As XElement = XElement.Parse(value)
        Dim sampleItem As New DimensionLinkTypeSection(element)

        For Each e As XElement In element.Elements()
            Dim itm As DimensionTypePartSection = Nothing

            ' Matching uses only the local name, so the namespace is ignored, and elements with
            ' any other name are skipped without a part being created.
            Select Case e.Name.LocalName
                Case "DimensionText" : itm = New DimensionTextSection(e)
                Case "DimensionSelector" : itm = New DimensionSelectorSection(e)
            End Select
            If itm IsNot Nothing Then
                ' The part is added to the new section first and only then made to parse its
                ' legacy data.
                sampleItem.AddChild(itm)
                itm.ForceParseLegacyData()
            End If
        Next
        Return sampleItem
    End Function

    Public Shared Function EqualsInVariableFormat(ByVal t1 As DimensionLinkTypeSection, ByVal t2 As DimensionLinkTypeSection) As Boolean
        ' Name, Key and GroupName play no part here: parts whose formats join to "Ab" match
        ' another type whose parts join to "aB".
        Dim s1 As String = t1.GetVaribleFormat
        Dim s2 As String = t2.GetVaribleFormat
        Return String.Equals(s1, s2, StringComparison.InvariantCultureIgnoreCase)

    End Function

    Public Function GetVaribleFormat() As String
        ' Each part's GetVariableFormat is joined in Parts order with no separator; a type with no
        ' parts gives an empty string.
        Dim e = Parts.GetEnumerator
        Dim sb As New StringBuilder
        While (e.MoveNext())
            sb.Append(e.Current.GetVariableFormat)
        End While

        Return sb.ToString

    End Function


    Public Shared Shadows Function Equals(ByVal t1 As DimensionLinkTypeSection, ByVal t2 As DimensionLinkTypeSection) As Boolean
        ' String.Equals without a comparison type is ordinal and case-sensitive, unlike the
        ' comparison in EqualsInVariableFormat.
        If Not String.Equals(t1.Key, t2.Key) Then Return False
        If Not String.Equals(t1.Name, t2.Name) Then Return False
        If Not String.Equals(t1.GroupName, t2.GroupName) Then Return False


        Dim e1 = t1.Parts.GetEnumerator
        Dim e2 = t2.Parts.GetEnumerator

        ' Both part lists are walked in step; if t1 runs out first, the check after the loop
        ' returns False when t2 still has parts.
        While (e1.MoveNext())
            If Not e2.MoveNext Then Return False
            If Not DimensionTypePartSection.Equals(e1.Current, e2.Current) Then Return False
        End While
        If (e2.MoveNext) Then Return False
        Return True

    End Function

    ''' <summary>
    ''' Returns document as XML string, with no variable definitions
    ''' </summary>
    ''' <returns></returns>
    Public Function ToXmlWithoutValues() As String
        ' Works on a copy, so this section's own element keeps its Id and children; the result is
        ' returned as a string, whereas ToXmlWithValues returns the element.
        Dim e As New XElement(Element)
        Dim a As XAttribute = e.Attribute("Id")
        If a IsNot Nothing Then a.Remove()
        e.Elements.Remove()
        For Each p As DimensionTypePartSection In FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
            e.Add(p.ToXmlWithoutValues)
        Next
        Return e.ToString
    End Function


    ''' <summary>
    ''' Creates copy of export
    ''' </summary>
    ''' <returns></returns>
    Public Function ToXmlWithValues() As XElement
        ' Same steps as ToXmlWithoutValues, but each part adds its ToXmlWithValues, so selector
        ' parts keep their SelectionData, Value and Expression attributes.
        Dim e As New XElement(Element)
        e.Elements.Remove()
        Dim a As XAttribute = e.Attribute("Id")
        If a IsNot Nothing Then a.Remove()

        For Each p As DimensionTypePartSection In FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
            e.Add(p.ToXmlWithValues)
        Next

        Return e
    End Function

#End Region

#End Region

#Region "Methods (1)"

    Protected Overrides Sub ParseLegacyData()
        ' Uses the same name mapping as Parse, returning Nothing for unknown element names, and
        ' then runs the base legacy parsing.
        ParseLegacyData(Of DimensionTypePartSection)(Element.Elements(), "Type parts",
            Function(e As XElement) As DimensionTypePartSection
                Select Case e.Name.LocalName
                    Case "DimensionText" : Return New DimensionTextSection(e)
                    Case "DimensionSelector" : Return New DimensionSelectorSection(e)
                End Select
                Return Nothing
            End Function)
        MyBase.ParseLegacyData()
    End Sub

#End Region

End Class
End Namespace
