' Describes a selector variable whose target type is stored on a var:Selector element, while
' SelectionData, Value and Expression live only in fields of the object. Those three are therefore
' not part of the element that CreateElement or the Item accessor works on.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class SelectorVariableType
    Inherits VariableType

    Friend Sub New(ByVal e As XElement, ByVal s As VariableSection)
        MyBase.New(e, s)
    End Sub

    Public Sub New(ByVal s As VariableSection)
        MyBase.New(s)
    End Sub

    Public Property TargetType As SelectorVariableTargetType
        Get
            Dim returnValue As SelectorVariableTargetType = SelectorVariableTargetType.Dimension
            [Enum].TryParse(Me.Item("TargetType", Element), returnValue)
            Return returnValue
        End Get
        Set(ByVal value As SelectorVariableTargetType)
            ' Stored as the enum member name, which is the form the getter parses back.
            Me.Item("TargetType", Element) = value.ToString
        End Set
    End Property

    Friend Overrides Function CreateElement() As XElement

        ' New elements start with an empty TargetType, a blank Group and a GroupIndex of 0, plus
        ' the default value from AddDefaultValue.
        Dim returnValue = <var:Selector TargetType="" Group="" GroupIndex="0"/>
        AddDefaultValue(returnValue)
        Return returnValue
    End Function

    Public Property SelectionData As String
        Get
            Return _selectionData
        End Get
        Set(ByVal value As String)
            _selectionData = value
        End Set
    End Property

    Public Property Value As String
        Get
            Return Me._value
        End Get
        Set(ByVal value As String)
            Me._value = value
        End Set
    End Property

    Public Property Expression As String
        Get
            Return Me._expression
        End Get
        Set(ByVal value As String)
            Me._expression = value
        End Set
    End Property
End Class
End Namespace
