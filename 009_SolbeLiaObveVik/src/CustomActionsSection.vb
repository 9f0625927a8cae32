' Defines the built-in container section named "Custom Actions". It is built from an XElement or
' from nothing, and each element it creates gets a fresh GUID Id.
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class CustomActionsSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Friend Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Custom Actions"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:CustomActions Id=<%= Guid.NewGuid.ToString %>/>
        End Function


    End Class
End Namespace
