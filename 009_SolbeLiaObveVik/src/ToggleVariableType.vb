' Describes an on/off variable as a var:Toggle element. The element holds the strings stored for
' the checked and unchecked states and whether the variable starts checked. All three properties
' read and write the element directly.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class ToggleVariableType
    Inherits VariableType

    Friend Sub New(ByVal e As XElement, ByVal s As VariableSection)
        MyBase.New(e, s)
        _falseValue = [Boolean].FalseString
    End Sub

    Public Sub New(ByVal s As VariableSection)
        MyBase.New(s)
        _falseValue = [Boolean].FalseString
    End Sub

    ''' <summary>
    ''' The string recorded for the checked state, kept verbatim on the element.
    ''' </summary>
    Public Property TrueValue As String
        Get
            Return Me.Item("TrueValue", Element)
        End Get
        Set(ByVal value As String)
            Me.Item("TrueValue", Element) = value
        End Set
    End Property

    Public Property FalseValue As String
        Get
            Return Me.Item("FalseValue", Element)
        End Get
        Set(ByVal value As String)
            Me.Item("FalseValue", Element) = value
        End Set
    End Property

    Public Property IsCheckedByDefault As Boolean
        Get
            Dim returnValue = False
            ' Anything other than a parseable Boolean string reads as False.
            Boolean.TryParse(Me.Item("IsCheckedByDefault", Element), returnValue)
            Return returnValue
        End Get
        Set(ByVal value As Boolean)
            Me.Item("IsCheckedByDefault", Element) = value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' New elements store 1 for checked, an empty string for unchecked and Boolean.FalseString for
    ''' the default state, which the IsCheckedByDefault getter parses as False.
    ''' </summary>
    Friend Overrides Function CreateElement() As XElement

        Dim returnValue = <var:Toggle
                              TrueValue=<%= 1.ToString %>
                              FalseValue=<%= String.Empty %>
                              IsCheckedByDefault=<%= [Boolean].FalseString %>/>
        Return returnValue
    End Function
End Class
End Namespace
