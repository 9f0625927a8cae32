Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' How a variable gets its default value; kept as the single child element of its default value
    ''' section, whose local name names the kind.
    ''' </summary>
    Public MustInherit Class DefaultValueType

        Private Const VariableNamespace As String = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"

        Private ReadOnly _section As DefaultValueBaseSection
        Private ReadOnly _element As XElement

        Public Sub New(section As DefaultValueBaseSection)
            _section = section
            _element = CreateElement()
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            _section = s
            _element = e
        End Sub

        ''' <summary>
        ''' The kind for the element, by its local name; an unknown kind gives no default value.
        ''' </summary>
        Public Shared Function Parse(section As DefaultValueBaseSection, e As XElement) As DefaultValueType
            Select Case e.Name.LocalName
                Case "TextDefaultValue" : Return New TextDefaultValue(e, section)
                Case "GuidDefaultValue" : Return New GuidDefaultValue(e, section)
                Case "DocumentExpressionDefaultValue" : Return New DocumentExpressionDefaultValue(e, section)
                Case "NumberSequenceDefaultValue" : Return New NumberSequenceDefaultValue(e, section)
                Case "DateDefaultValue" : Return New DateDefaultValue(e, section)
                Case "UserNameDefaultValue" : Return New UserNameDefaultValue(e, section)
            End Select
            Return New NoneDefaultValue(e, section)
        End Function

        Public ReadOnly Property Section As DefaultValueBaseSection
            Get
                Return _section
            End Get
        End Property

        Public ReadOnly Property Element As XElement
            Get
                Return _element
            End Get
        End Property

        ''' <summary>
        ''' The type of the variable the default value belongs to.
        ''' </summary>
        Public ReadOnly Property VariableType As VariableTypeSection
            Get
                Dim variable = If(_section Is Nothing, Nothing, _section.GetVariable())
                If variable Is Nothing Then Return Nothing
                Return variable.Type
            End Get
        End Property

        ''' <summary>
        ''' The default value is given also to a variable that has a value, as long as it is empty.
        ''' </summary>
        Public Property ApplyWhenEmpty As Boolean
            Get
                If _element Is Nothing Then Return False
                Dim result As Boolean
                Boolean.TryParse(_element.@ApplyWhenEmpty, result)
                Return result
            End Get
            Set(value As Boolean)
                _element.@ApplyWhenEmpty = value.ToString(Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return GetDisplayName()
            End Get
        End Property

        Public Overridable ReadOnly Property IsAttachedToVariable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable Function CreateElement() As XElement
            Return Nothing
        End Function

        Public Overridable Function GetDefaultValue(p As IDefaultValueProvider) As String
            Return String.Empty
        End Function

        Public Overridable ReadOnly Property HasDefaultValue As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overridable Function GetDisplayName() As String
            Return String.Empty
        End Function

        ''' <summary>
        ''' Declares the var prefix on a new element, so that it is written as var:....
        ''' </summary>
        Protected Sub AddBaseElements(e As XElement)
            e.SetAttributeValue(XNamespace.Xmlns + "var", VariableNamespace)
        End Sub

    End Class

    ''' <summary>
    ''' The document's name as the default value: the model file name, and, where the document has
    ''' one, the configuration after the provider's separator.
    ''' </summary>
    Public Class DocumentExpressionDefaultValue
        Inherits DefaultValueType

        Public Sub New(section As DefaultValueBaseSection)
            MyBase.New(section)
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            MyBase.New(e, s)
        End Sub

        ''' <summary>
        ''' The expression the default value is read by, and the document part it is read from.
        ''' </summary>
        Public Property Value As String
            Get
                Return If(Element.@Value, String.Empty)
            End Get
            Set(value As String)
                Element.@Value = value
            End Set
        End Property

        Public Property Target As DocumentExpressionTarget
            Get
                Dim result As DocumentExpressionTarget
                [Enum].TryParse(Element.@Target, result)
                Return result
            End Get
            Set(value As DocumentExpressionTarget)
                Element.@Target = value.ToString()
            End Set
        End Property

        Public Overrides Function CreateElement() As XElement
            Dim e = New XElement(XName.Get("DocumentExpressionDefaultValue", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
            AddBaseElements(e)
            Return e
        End Function

        Public Overrides Function GetDefaultValue(p As IDefaultValueProvider) As String
            Dim document = TryCast(p, IDocumentExpressionDefaultValueProvider)
            If document Is Nothing Then Return String.Empty
            Dim result = document.GetModelFileName()
            Dim configuration = document.GetConfigurationName()
            If Not String.IsNullOrEmpty(configuration) Then result &= document.GetConfigurationSeparator() & configuration
            Return result
        End Function

        Public Overrides ReadOnly Property HasDefaultValue As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Function GetDisplayName() As String
            Return "Document name"
        End Function
    End Class

    ''' <summary>
    ''' A fixed text as the default value.
    ''' </summary>
    Public Class TextDefaultValue
        Inherits DefaultValueType

        Public Sub New(section As DefaultValueBaseSection)
            MyBase.New(section)
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            MyBase.New(e, s)
        End Sub

        Public Property Value As String
            Get
                Return If(Element.@Value, String.Empty)
            End Get
            Set(value As String)
                Element.@Value = value
            End Set
        End Property

        Public Overrides Function CreateElement() As XElement
            Dim e = New XElement(XName.Get("TextDefaultValue", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"), New XAttribute("Value", ""))
            AddBaseElements(e)
            Return e
        End Function

        Public Overrides Function GetDefaultValue(p As IDefaultValueProvider) As String
            Return Value
        End Function

        Public Overrides ReadOnly Property HasDefaultValue As Boolean
            Get
                Return Not String.IsNullOrEmpty(Value)
            End Get
        End Property

        Protected Overrides Function GetDisplayName() As String
            Return $"Text ""{Value}"""
        End Function
    End Class

End Namespace
