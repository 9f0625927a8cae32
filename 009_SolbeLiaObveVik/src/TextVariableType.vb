' Describes a free-text variable as a var:Text element and exposes whether it is multiline and how
' many lines it shows. Both settings are parsed from the element on every read.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class TextVariableType
    Inherits VariableType

    Friend Sub New(ByVal e As XElement, ByVal s As VariableSection)
        MyBase.New(e, s)
    End Sub

    Public Sub New(ByVal s As VariableSection)
        MyBase.New(s)
    End Sub

    Friend Overrides Function CreateElement() As XElement

        ' New elements are single-line with Lines set to 1, written in invariant form so that the
        ' getters parse them back.
        Dim returnValue = <var:Text
                              IsMultiline=<%= False.ToString(Globalization.CultureInfo.InvariantCulture) %>
                              Lines="1"/>
        AddDefaultValue(returnValue)
        Return returnValue
    End Function

    Public Property IsMultiline As Boolean
        Get
            Dim returnValue As Boolean
            Boolean.TryParse(Me.Item("IsMultiline", Element), returnValue)
            Return returnValue
        End Get
        Set(value As Boolean)
            Me.Item("IsMultiline", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property Lines As Integer
        Get
            Dim returnValue As Integer
            ' A missing or non-numeric value reads as 0, not the 1 written for new elements.
            Integer.TryParse(Me.Item("Lines", Element), returnValue)
            Return returnValue
        End Get
        Set(value As Integer)
            Me.Item("Lines", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property
End Class
End Namespace
