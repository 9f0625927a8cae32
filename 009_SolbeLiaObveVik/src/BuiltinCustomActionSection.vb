' Defines the built-in section shown as "Custom Actions". Its three constructors pass their
' arguments straight to BuiltinProfileSection, and CreateElement builds a bare cw:CustomActions
' element.
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    <LocalizeContextMenuBy(GetType(CustomActionSectionBase))>
    Public Class BuiltinCustomActionSection
        Inherits BuiltinProfileSection

        Friend Sub New(parent As CustomActionsSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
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
            Dim e As XElement
            ' The element is created with no attributes at all, so it gets no Id, unlike the other
            ' section elements in these files.
            e = <cw:CustomActions/>
            Return e
        End Function


    End Class
End Namespace
