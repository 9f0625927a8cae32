' Describes a variable whose values come from a list section and keeps its ListRef on the
' underlying var:Material element. New elements get an empty ListRef, a fixed display column and a
' default value added by AddDefaultValue.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class MaterialVariableType
    Inherits VariableType

    Friend Sub New(ByVal e As XElement, ByVal s As VariableSection)
        MyBase.New(e, s)

        _listRef = e.@ListRef
    End Sub

    Public Sub New(ByVal s As VariableSection)
        MyBase.New(s)
    End Sub

    Friend Overrides Function CreateElement() As XElement

        Dim returnValue = <var:Material
                              ListRef=<%= String.Empty %>
                              DisplayColumnRef="MaterialNameColumn"/>
        AddDefaultValue(returnValue)
        Return returnValue
    End Function

    ''' <summary>
    ''' Marked as a reference to a ListSection; reads and writes go straight to the element.
    ''' </summary>
    <IsProfileSectionReference(GetType(ListSection))> Public Property ListRef As String
        Get
            Return Me.Item("ListRef", Element)
        End Get
        Set(ByVal value As String)
            Me.Item("ListRef", Element) = value
        End Set
    End Property

End Class
End Namespace
