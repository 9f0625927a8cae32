' Models a dimension link type: a named, keyed and grouped sequence of parts, each either literal
' text or a selector bound to another variable. Parse builds a type and its parts from an XML
' string. The two ToXml methods rebuild a copy of the element from its parts with the Id removed.
' Equals compares two types field by field and part by part, and ToString joins the name with the
' parts' own text into a readable label.
Namespace SolbeLia.ObveVik
    Public Class DimensionLinkTypeSection
        Inherits UserDefinedProfileSection

        ''' <summary>
        ''' Shared instance that Parse returns for null or empty input; every such call gets the
        ''' same object, so a change made to it is seen by all holders.
        ''' </summary>
        Public Shared ReadOnly Property Empty As New DimensionLinkTypeSection()

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsEditableProperty>
        <System.ComponentModel.Category("Behavior")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <System.ComponentModel.Category("Behavior")>
        Public Property Key As String
            Get
                Return [Property]("Key").Value
            End Get
            Set(value As String)
                [Property]("Key").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <System.ComponentModel.Category("Behavior")>
        Public Property GroupName As String
            Get
                Return [Property]("GroupName").Value
            End Get
            Set(value As String)
                [Property]("GroupName").Value = value
            End Set
        End Property

        Public ReadOnly Property Parts As IEnumerable(Of DimensionTypePartSection)
            Get
                Return FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim xv As XNamespace = "http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd"
            Dim el = New XElement(xv + "DimensionLinkType", New XAttribute("Id", Guid.NewGuid().ToString()), New XAttribute(XNamespace.Xmlns + "var", xv))

            Return el
        End Function

        ''' <summary>
        ''' Produces the name, one space, then each part's text with no separator; for Name "Size"
        ''' with a text part "W=" and a selector named "width" the result is "Size W={width}". With
        ''' no parts, the trailing space remains.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim builder As New Text.StringBuilder()
            builder.Append(Name)
            builder.Append(" ")
            For Each part In Parts
                builder.Append(part.ToString())
            Next
            Return builder.ToString()
        End Function

        Public Shared Function Parse(value As String) As DimensionLinkTypeSection
            If String.IsNullOrEmpty(value) Then
                Return Empty
            End If

            ' XElement.Parse throws on malformed XML, so any non-empty value must be a well-formed
            ' element.
            Dim data = XElement.Parse(value)
            Dim [type] = New DimensionLinkTypeSection(data)
            ' Only DimensionText and DimensionSelector children become parts, and any other
            ' element name is skipped. Each part is attached before ForceParseLegacyData runs, so
            ' its legacy conversion happens with the part already inside this type.
            For Each el In data.Elements()
                Dim part As DimensionTypePartSection = Nothing
                Select Case el.Name.LocalName
                    Case "DimensionText"
                        part = New DimensionTextSection(el)
                    Case "DimensionSelector"
                        part = New DimensionSelectorSection(el)

                End Select
                If part IsNot Nothing Then
                    [type].AddChild(part, Nothing)
                    part.ForceParseLegacyData()

                End If
            Next
            Return [type]
        End Function

        ''' <summary>
        ''' Both arguments must be non-Nothing, because their properties are read directly. Strings
        ''' are compared ordinally, and parts are compared pairwise in order, so the same parts in a
        ''' different order are unequal.
        ''' </summary>
        Public Overloads Shared Function Equals(t1 As DimensionLinkTypeSection, t2 As DimensionLinkTypeSection) As Boolean
            If Not String.Equals(t1.Key, t2.Key) Then Return False
            If Not String.Equals(t1.Name, t2.Name) Then Return False
            If Not String.Equals(t1.GroupName, t2.GroupName) Then Return False

            Dim enumerator1 = t1.Parts.GetEnumerator()
            Dim enumerator2 = t2.Parts.GetEnumerator()

            ' Walks both part lists together. If t1 has parts [A, B] and t2 has only [A], the
            ' second MoveNext on t2 fails and the result is False; the check after the loop
            ' catches the case where t2 is the longer list.
            While enumerator1.MoveNext()
                If Not enumerator2.MoveNext() Then Return False
                If Not DimensionTypePartSection.Equals(enumerator1.Current, enumerator2.Current) Then Return False
            End While
            If enumerator2.MoveNext() Then Return False

            Return True
        End Function

        Public Function ToXmlWithoutValues() As String
            ' Works on a copy of Element, so the live section is not altered. The original
            ' children are dropped and replaced by each part's value-free XML, and the Id is
            ' removed so the result depends only on content.
            Dim el = New XElement(Element)
            Dim a = el.Attribute("Id")
            If a IsNot Nothing Then a.Remove()
            el.Elements.Remove()
            For Each part In FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
                el.Add(part.ToXmlWithoutValues())
            Next
            Return el.ToString
        End Function

        ''' <summary>
        ''' Same rebuild as ToXmlWithoutValues, but the parts keep their chosen values and an
        ''' XElement is returned instead of a string.
        ''' </summary>
        Public Function ToXmlWithValues() As XElement
            Dim el = New XElement(Element)
            el.Elements.Remove()
            Dim a = el.Attribute("Id")
            If a IsNot Nothing Then a.Remove()
            For Each part In FindImmediateChildren(Of DimensionTypePartSection)(Nothing)
                el.Add(part.ToXmlWithValues())
            Next

            Return el
        End Function

        Protected Overrides Sub ParseLegacyData()
            ' Converts legacy child elements into parts using the same two element names as Parse;
            ' the factory returns Nothing for any other name. The base conversion runs afterwards.
            ParseLegacyData(Of DimensionTypePartSection)(Element.Elements(), "Type parts", Function(e)
                                                                                               Select Case e.Name.LocalName
                                                                                                   Case "DimensionText"
                                                                                                       Return New DimensionTextSection(e)
                                                                                                   Case "DimensionSelector"
                                                                                                       Return New DimensionSelectorSection(e)
                                                                                               End Select
                                                                                               Return Nothing
                                                                                           End Function)
            MyBase.ParseLegacyData()
        End Sub
    End Class
End Namespace
