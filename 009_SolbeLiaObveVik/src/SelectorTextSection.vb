' Represents a selector part that holds literal text. The text is stored in the Value attribute of
' a SelectorText element, which starts with the placeholder Id "TempId".
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Public Class SelectorTextSection
        Inherits SelectorPartSection

        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:SelectorText Id="TempId" xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"/>
        End Function

        Public Overrides Sub CreateChildren()
            ' Adds no behaviour of its own and simply defers to the base implementation.
            MyBase.CreateChildren()
        End Sub

        Public Property Value As String
            Get
                ' Returns Nothing when the Value attribute has not been set.
                Return Element.@Value
            End Get
            Set(value As String)
                Element.@Value = value
            End Set
        End Property
    End Class
End Namespace
