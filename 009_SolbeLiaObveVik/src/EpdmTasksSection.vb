' Holds task definitions. Legacy parsing detaches its element from any parent, wraps each
' EpdmTaskDefinition child as an EpdmTaskSection under the label "EPDM Tasks", then runs the base
' parsing; a new container starts as an empty Tasks element.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class EpdmTasksSection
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

            Me.ParseLegacyData(Of EpdmTaskSection)(
               Element.<cw:EpdmTaskDefinition>, "EPDM Tasks", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement

            Dim result = <cw:Tasks/>

            Return result
        End Function

    End Class

End Namespace
