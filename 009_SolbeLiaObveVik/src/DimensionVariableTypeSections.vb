' Defines the two kinds of part a dimension link type is built from: a selector that points at
' another variable and carries the chosen selection, and a piece of literal text. Each part
' serializes itself in two forms for its owning link type, one with per-use values and one
' without, and both forms drop the Id. Each part also gives a short text form that the owner uses
' when it builds its label.
Imports System.Text

Namespace SolbeLia.ObveVik
    Public Class DimensionSelectorSection
        Inherits DimensionTypePartSection

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        <IsEditableProperty>
        <HideInEditor>
        <System.ComponentModel.Category("Behavior")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Raw stored text of the TargetVariable property; TargetVariable below reads the same
        ''' property as a resolved VariableSection.
        ''' </summary>
        Public ReadOnly Property TargetVariableRef As String
            Get
                Return [Property]("TargetVariable").Value
            End Get
        End Property

        <System.ComponentModel.Category("Behavior")>
        Public Property TargetVariable As VariableSection
            Get
                Return TypedProperty(Of VariableSection)("TargetVariable").TypedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("TargetVariable").TypedValue = value
            End Set
        End Property

        <HideInEditor>
        <System.ComponentModel.Category("Behavior")>
        <IsEditableProperty>
        Public Property SelectionData As String
            Get
                Return [Property]("SelectionData").Value
            End Get
            Set(value As String)
                [Property]("SelectionData").Value = value
            End Set
        End Property

        <System.ComponentModel.Category("Behavior")>
        <HideInEditor>
        <IsEditableProperty>
        Public Property Value As String
            Get
                Return [Property]("Value").Value
            End Get
            Set(value As String)
                [Property]("Value").Value = value
            End Set
        End Property

        <HideInEditor>
        <System.ComponentModel.Category("Behavior")>
        <IsEditableProperty>
        Public Property Expression As String
            Get
                Return [Property]("Expression").Value
            End Get
            Set(value As String)
                [Property]("Expression").Value = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim xv As XNamespace = "http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd"
            Dim el = New XElement(xv + "DimensionSelector", New XAttribute("Id", Guid.NewGuid().ToString()), New XAttribute(XNamespace.Xmlns + "var", xv))
            Return el
        End Function

        ''' <summary>
        ''' Strips SelectionData, Value and Expression as well as the Id, so two selectors that
        ''' differ only in what was chosen produce the same XML. Name and the target variable are
        ''' kept.
        ''' </summary>
        Friend Overrides Function ToXmlWithoutValues() As XElement
            Dim el = ToXml()
            Dim a = el.Attribute("SelectionData")
            If a IsNot Nothing Then a.Remove()
            a = el.Attribute("Value")
            If a IsNot Nothing Then a.Remove()
            a = el.Attribute("Expression")
            If a IsNot Nothing Then a.Remove()
            a = el.Attribute("Id")
            If a IsNot Nothing Then a.Remove()
            Return el
        End Function

        ''' <summary>
        ''' Keeps the chosen values and drops only the Id.
        ''' </summary>
        Friend Overrides Function ToXmlWithValues() As XElement
            Dim el = ToXml()
            Dim a = el.Attribute("Id")
            If (a IsNot Nothing) Then a.Remove()
            Return el
        End Function

        ''' <summary>
        ''' Wraps the name in braces, so a selector named "width" is shown as "{width}".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim v As New StringBuilder()
            v.Append("{"c)
            v.Append(Name)
            v.Append("}")
            Return v.ToString()
        End Function

    End Class

    Public Class DimensionTextSection
        Inherits DimensionTypePartSection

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
        Public Property Value As String
            Get
                Return [Property]("Value").Value
            End Get
            Set(value As String)
                [Property]("Value").Value = value
            End Set
        End Property

        Friend Overrides Function ToXmlWithoutValues() As XElement
            Dim el = ToXml()
            Dim a = el.Attribute("Id")
            If (a IsNot Nothing) Then a.Remove()
            Return el
        End Function

        ''' <summary>
        ''' Text parts carry no per-use values, so both forms are the same: the element with its Id
        ''' removed.
        ''' </summary>
        Friend Overrides Function ToXmlWithValues() As XElement
            Return ToXmlWithoutValues()
        End Function

        Public Overrides Function ToString() As String
            Return Value
        End Function

        Protected Overrides Function CreateElement() As XElement
            Dim xv As XNamespace = "http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd"
            Dim el = New XElement(xv + "DimensionText", New XAttribute("Id", Guid.NewGuid().ToString()), New XAttribute(XNamespace.Xmlns + "var", xv))
            Return el
        End Function

        ''' <summary>
        ''' Moves legacy text content into an unqualified Value attribute. For example, a
        ''' DimensionText element whose text is "mm" ends up with Value="mm" and no text. Empty
        ''' content is left alone, so an element that already uses the attribute keeps it. When an
        ''' element has both, the text overwrites the attribute.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            Dim xns As XNamespace = ""
            Dim valueName As XName = xns + "Value"
            Dim value = Me.Element.Value
            If Not String.IsNullOrEmpty(value) Then
                Me.Element.SetAttributeValue(valueName, value)
                ' Clearing the text afterwards stops the value from being moved again on a later
                ' pass.
                Me.Element.Value = String.Empty
            End If
            MyBase.ParseLegacyData()
        End Sub

    End Class
End Namespace
