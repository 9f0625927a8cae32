' Describes a data source for material lists. New elements get a fresh GUID as their Id, and
' legacy data is parsed into material list sections before the base class parses its own part.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	Public Class MaterialDataSourceSection
		Inherits Global.SolbeLia.ObveVik.DataSourceSection

		Friend Sub New(parent As MaterialListsSection, serializedSection As Global.SolbeLia.ObveVik.Interfaces.SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Friend Sub New()
			MyBase.New()
		End Sub

		Friend Sub New(e As Global.System.Xml.Linq.XElement)
			MyBase.New(e)
		End Sub

		Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
			Get
				Return False
			End Get
		End Property

		Protected Overrides Function CreateElement() As Global.System.Xml.Linq.XElement
			Dim element = <cw:MaterialDataSource Id=<%= Global.System.Guid.NewGuid().ToString() %>/>
			Return element
		End Function

		Protected Overrides Sub ParseLegacyData()
			' Each MaterialList child becomes a MaterialListSection under the "Material Lists"
			' label.
			ParseLegacyData(Of MaterialListSection)(Element.<cw:MaterialList>, "Material Lists", Nothing)
			Call MyBase.ParseLegacyData
		End Sub

	End Class
End Namespace
