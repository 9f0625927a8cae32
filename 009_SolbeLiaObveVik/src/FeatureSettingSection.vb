' A feature setting whose value type comes from the stored Type; new elements are
' cw:FeatureSetting with a fresh GUID Id and a System.String Type.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class FeatureSettingSection
    Inherits FeatureSettingSectionBase

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property ValueType As System.Type
        Get
            Return Type
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Return <cw:FeatureSetting Id=<%= Guid.NewGuid.ToString %> Type=<%= GetType(String).FullName %>/>
    End Function
End Class
End Namespace
