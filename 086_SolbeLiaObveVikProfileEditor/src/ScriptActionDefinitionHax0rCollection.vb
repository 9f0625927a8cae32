''' <summary>
''' Specializes the reference collection for script actions. It passes ScriptActionRef as the
''' reference attribute name, builds new references as ScriptAction elements in the scripting
''' namespace, and names each item after its definition's Name attribute.
''' </summary>
Public Class ScriptActionDefinitionHax0rCollection
    Inherits DefinitionReferenceHax0rCollection

    Friend Sub New(ByVal definitions As IEnumerable(Of XElement), ByVal referenceElements As XElement)
        MyBase.New(definitions, referenceElements, "ScriptActionRef")
    End Sub

    Friend Overrides Function CreateReferenceElement(ByVal h As DefinitionReferenceHax0r) As System.Xml.Linq.XElement

        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd"

        Dim result As XElement = New XElement(ns.GetName("ScriptAction"))
        With result
            ' A definition without an Id adds Nothing, which Add ignores, and leaves a reference
            ' with no ScriptActionRef.
            .Add(If(h.DefinitionElement.@Id Is Nothing, Nothing, New XAttribute(XNamespace.None.GetName("ScriptActionRef"), h.DefinitionElement.@Id)))
            ' Declares the scr prefix so the element serializes using it.
            .Add(New XAttribute(XNamespace.Xmlns.GetName("scr"), ns.NamespaceName))
        End With
        Return result
    End Function

    Friend Overrides Function GetName(ByVal h As DefinitionReferenceHax0r) As String
        Return h.DefinitionElement.@Name
    End Function

End Class
