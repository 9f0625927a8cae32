' Holds hook definitions. Legacy parsing detaches its element from any parent, wraps each
' EpdmHookDefinition child as an EpdmHookSection, passing the label "EPDM Commands", then calls
' the base parsing; a new container starts as an empty Hooks element.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class EpdmHooksSection
        Inherits BuiltinProfileSection

        Friend Sub New()
            MyBase.New()
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Overrides Sub ParseLegacyData()

            If Element.Parent IsNot Nothing Then
                Element.Remove()
            End If

            Me.ParseLegacyData(Of EpdmHookSection)(
               Element.<cw:EpdmHookDefinition>, "EPDM Commands", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement

            Dim result = <cw:Hooks/>

            Return result
        End Function

    End Class

End Namespace
