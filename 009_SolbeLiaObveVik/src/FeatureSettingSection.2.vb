' Represents a feature setting stored as a FeatureSetting XML element, building on
' FeatureSettingSectionBase. ValueType reports the section's Type member. A new element gets a
' fresh Guid Id and its Type set to the full name of String.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class FeatureSettingSection
        Inherits FeatureSettingSectionBase
#Region "Constructors"

        Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)

        End Sub
        Sub New(e As XElement)
            MyBase.New(e)


        End Sub
        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property ValueType As Type
            Get
                Return Type
            End Get
        End Property


#End Region
        Protected Overrides Function CreateElement() As XElement
            Return <cw:FeatureSetting Id=<%= Guid.NewGuid.ToString %> Type=<%= GetType(String).FullName %>/>
        End Function
    End Class

End Namespace
