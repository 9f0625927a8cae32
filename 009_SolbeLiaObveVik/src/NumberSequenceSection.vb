' Defines a variable-input section for a number-sequence control. A new XML element gets a fresh
' GUID Id and NewNumberTitle set to "New". All constructors are Friend, so only code in the same
' assembly can create one.
Imports System.Xml.Linq
Namespace SolbeLia.ObveVik
Public Class NumberSequenceSection
    Inherits VariableInputSection

    Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub


    Protected Overrides Function CreateElement() As XElement
        ' NewNumberTitle starts as "New" only on freshly created elements; loaded elements keep
        ' whatever they already contain.
        Return <cw:NumberSequenceControl Id=<%= Guid.NewGuid.ToString %>
                                         NewNumberTitle="New"
                                         xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
               </cw:NumberSequenceControl>
    End Function


End Class
End Namespace
