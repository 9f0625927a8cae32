' Defines a non-builtin data source section stored as a MaterialDataSource element, which gets a
' fresh GUID Id when created new. Its legacy parsing turns MaterialList child elements into
' material list sections labelled "Material Lists", then defers to the base parsing.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class MaterialDataSourceSection
        Inherits DataSourceSection
        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' Each new element gets a different random GUID as its Id.
            Return <cw:MaterialDataSource Id=<%= Guid.NewGuid.ToString() %>/>
        End Function

        Protected Overrides Sub ParseLegacyData()
            Me.ParseLegacyData(Of MaterialListSection)(Element.Elements(XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("MaterialList")), "Material Lists", Nothing)
            MyBase.ParseLegacyData()
        End Sub
    End Class
End Namespace
