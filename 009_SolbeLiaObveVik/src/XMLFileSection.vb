' Declares the profile section for an XML data file. It adds nothing to DataFileSection except
' reporting itself as not built in and creating an XmlFile element with a fresh GUID Id.
Imports <xmlns="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class XmlFileSection
        Inherits DataFileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim en = <XmlFile Id=<%= Guid.NewGuid.ToString %>></XmlFile>
            Return en
        End Function

    End Class
End Namespace
