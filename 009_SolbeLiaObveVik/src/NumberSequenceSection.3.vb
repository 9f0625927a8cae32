' A variable input section whose new element is a NumberSequenceControl with a fresh Guid Id and a
' NewNumberTitle attribute that starts as "New". All of its constructors are Friend, so only code
' in the same assembly can create one.
Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents a text box that accepts a number
''' </summary>
Public Class NumberSequenceSection
    Inherits VariableInputSection

    Friend Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New()
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        Dim root As XElement = <NumberSequenceControl <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>
                                   Id=<%= Guid.NewGuid.ToString %>
                                   NewNumberTitle="New"/>
        Return root
    End Function

End Class
End Namespace
