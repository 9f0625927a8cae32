' Built-in container that holds the user interfaces of a mode. Its legacy conversion detaches the
' element from any parent and turns each cw:UserInterface child into a UserInterfaceSection. A new
' container gets a bare cw:UserInterfaces element with no Id.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class UserInterfacesSection
	Inherits BuiltinProfileSection

	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New()
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(e As System.Xml.Linq.XElement)
		MyBase.New(e)
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
		Get
			' True marks this as a built-in section, unlike the UserInterfaceSection children it
			' holds, which derive from UserDefinedProfileSection.
			Return True
		End Get
	End Property

	'--------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Sub ParseLegacyData()
		' The parent check avoids the exception that XElement.Remove raises on an element without
		' a parent.
		If Element.Parent IsNot Nothing Then Element.Remove()

		' The title is the fixed string "User interfaces", since the container has no name of its
		' own.
		ParseLegacyData(Of UserInterfaceSection)(Element.<cw:UserInterface>, "User interfaces", Nothing)
		MyBase.ParseLegacyData()
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Function CreateElement() As XElement
		Return <cw:UserInterfaces/>
	End Function

	'--------------------------------------------------------------------------------------------------------------------------
	Public Overrides Function ToString() As String
		' Without a ModeSection ancestor the mode name is left empty.
		Return String.Format("{0} / User Interfaces", FindParent(Of ModeSection)()?.DisplayName)
	End Function
End Class
End Namespace
