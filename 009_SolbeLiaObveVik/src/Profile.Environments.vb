' Built-in container section for environments; a new instance starts as an empty Environments
' element in the profile namespace.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Partial Public Class EnvironmentsSection
        Inherits BuiltinProfileSection
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Friend Sub New()
            MyBase.New()
        End Sub
        Protected Overrides Function CreateElement() As XElement
            Return <cw:Environments/>
        End Function
    End Class
End Namespace
