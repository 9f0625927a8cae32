' Defines the save-as mode, which never shows table views and applies to parts, assemblies and
' drawings but not when no document is open. A newly created element gets a fresh Guid Id and the
' cw namespace declaration.
Imports SolbeLia.Interfaces.Cad.DocumentType
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class SaveAsModeSection
        Inherits ModeSection

        Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Property ShowTableViewsByDefault As Boolean
            Get
                ' The getter ignores any stored value and reports False.
                Return False
            End Get
            Set(value As Boolean)
                'Do nothing, since it never shows tables.
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return New XElement(GetXmlNamespace(cw) + "SaveAsMode",
                                New XAttribute("Id",
                                               Guid.NewGuid.ToString),
                                New XAttribute(XNamespace.Xmlns + "cw",
                                               GetXmlNamespace(cw).NamespaceName))
        End Function

        Public Overrides Function IsValidFor(documentType As Nullable(Of Interfaces.Cad.DocumentType)) As Boolean
            If documentType Is Nothing Then
                ' With no document, this mode is never offered.
                Return False
            End If
            Select Case documentType
                Case Part
                    Return True
                Case Assembly
                    Return True
                Case Drawing
                    Return True
            End Select
            ' Any document type value other than part, assembly or drawing is rejected.
            Return False
        End Function

    End Class
End Namespace
