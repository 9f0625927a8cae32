' Models a user-kind variable in a section, built from parsed XML or created new, and serialises
' itself as a var:User element.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class UserVariableType
    Inherits VariableType

    ''' <summary>
    ''' Friend keeps construction from parsed XML inside this assembly; outside callers use the
    ''' section-only constructor.
    ''' </summary>
    Friend Sub New(ByVal e As XElement, ByVal s As VariableSection)
        MyBase.New(e, s)
    End Sub

    Public Sub New(ByVal s As VariableSection)
        MyBase.New(s)
    End Sub

    Friend Overrides Function CreateElement() As XElement

        ' User variables have no type-specific attributes, only the default value.
        Dim returnValue = <var:User/>
        AddDefaultValue(returnValue)
        Return returnValue
    End Function
End Class
End Namespace
