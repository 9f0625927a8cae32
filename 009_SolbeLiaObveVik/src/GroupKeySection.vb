' Wraps one GroupKey element and exposes its Key attribute. The one-argument constructor appends a
' new element to the parent's element, and the other wraps an existing one.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class GroupKeySection
        Inherits XmlElementSection

        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)
            ' The cast requires an XmlElementSection parent; the new GroupKey element becomes a
            ' child of that parent's element.
            DirectCast(parent, XmlElementSection).Element.Add(Element)
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Create element
            Dim myElement As XElement = <cw:GroupKey Id="TempId"/>
            Return myElement

        End Function


        Public Property Key As String
            Get
                ' The attribute is read directly each time, so a missing Key attribute gives
                ' Nothing.
                Return Element.@Key
            End Get
            Set(value As String)
                Element.@Key = value

            End Set
        End Property

    End Class

End Namespace
