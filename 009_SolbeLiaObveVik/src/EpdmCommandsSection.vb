' Holds the vault's command definitions. When legacy data is parsed, it detaches its element from
' any parent, wraps each EpdmCommandDefinition child as an EpdmCommandSection under the label
' "EPDM Commands", then runs the base parsing.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class EpdmCommandsSection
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

            Me.ParseLegacyData(Of EpdmCommandSection)(
                Element.<cw:EpdmCommandDefinition>, "EPDM Commands", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement

            Dim result = <cw:Commands/>

            Return result
        End Function

    End Class

End Namespace
