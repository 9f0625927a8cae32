Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The next number of a number generator as the default value.
    ''' </summary>
    Public Class NumberSequenceDefaultValue
        Inherits DefaultValueType

        Public Sub New(section As DefaultValueBaseSection)
            MyBase.New(section)
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            MyBase.New(e, s)
        End Sub

        Public Property NumberGeneratorRef As String
            Get
                Return If(Element.@NumberGeneratorRef, String.Empty)
            End Get
            Set(value As String)
                Element.@NumberGeneratorRef = value
            End Set
        End Property

        Public Overrides Function CreateElement() As XElement
            Dim e = New XElement(XName.Get("NumberSequenceDefaultValue", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"), New XAttribute("NumberGeneratorRef", ""))
            AddBaseElements(e)
            Return e
        End Function

        Public Overrides Function GetDefaultValue(p As IDefaultValueProvider) As String
            Dim sequence = TryCast(p, INumberSequenceDefaultValueProvider)
            Return If(sequence Is Nothing, String.Empty, sequence.GetNextNumber())
        End Function

        Public Overrides ReadOnly Property HasDefaultValue As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Today's date, written with a format, as the default value.
    ''' </summary>
    Public Class DateDefaultValue
        Inherits DefaultValueType

        Public Sub New(section As DefaultValueBaseSection)
            MyBase.New(section)
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            MyBase.New(e, s)
        End Sub

        Public Property Format As String
            Get
                Return If(Element.@Format, String.Empty)
            End Get
            Set(value As String)
                Element.@Format = value
            End Set
        End Property

        Public Overrides Function CreateElement() As XElement
            Dim e = New XElement(XName.Get("DateDefaultValue", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
            AddBaseElements(e)
            Return e
        End Function

        Public Overrides Function GetDefaultValue(p As IDefaultValueProvider) As String
            If Not String.IsNullOrEmpty(Format) Then Return Date.Today.ToString(Format)
            Dim dates = TryCast(p, IDateDefaultValueProvider)
            Return If(dates Is Nothing, String.Empty, dates.GetTodayDate())
        End Function

        Public Overrides ReadOnly Property HasDefaultValue As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The name of the user as the default value.
    ''' </summary>
    Public Class UserNameDefaultValue
        Inherits DefaultValueType

        Public Sub New(section As DefaultValueBaseSection)
            MyBase.New(section)
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            MyBase.New(e, s)
        End Sub

        Public Overrides Function CreateElement() As XElement
            Dim e = New XElement(XName.Get("UserNameDefaultValue", "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"))
            AddBaseElements(e)
            Return e
        End Function

        Public Overrides Function GetDefaultValue(p As IDefaultValueProvider) As String
            Return Environment.UserName
        End Function

        Public Overrides ReadOnly Property HasDefaultValue As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace
