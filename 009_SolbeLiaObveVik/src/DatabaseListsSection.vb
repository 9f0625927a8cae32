' Defines the built-in list container for database connections, written as an empty cw:Lists
' element. Legacy parsing turns its cw:DatabaseConnection children into connection sections before
' the base list parsing runs.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class DatabaseListsSection
        Inherits ListTypeSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()

        End Sub

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub ParseLegacyData()
            ParseLegacyData(Of DatabaseConnectionSection)(Element.<cw:DatabaseConnection>, "Database Connections", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:Lists/>
        End Function
    End Class
End Namespace
