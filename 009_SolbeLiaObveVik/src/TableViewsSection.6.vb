' Built-in container for a mode's table views. During legacy conversion it detaches its element
' from its parent and turns each cw:TableView child into an ItemTableSection. New containers get a
' bare cw:TableViews element with no Id.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public Class TableViewsSection
	Inherits BuiltinProfileSection

#Region "Constructors"
	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New()
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(e As System.Xml.Linq.XElement)
		MyBase.New(e)
	End Sub

#End Region

#Region "Methods"

	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Sub ParseLegacyData()
		' XElement.Remove throws when the element has no parent, hence the check; afterwards the
		' element stands alone with its children.
		If Element.Parent IsNot Nothing Then Element.Remove()

		' The title is the fixed string "Table views", since the container has no name of its own.
		ParseLegacyData(Of ItemTableSection)(Element.<cw:TableView>, "Table views", Nothing)
		MyBase.ParseLegacyData()
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Creates a wrapping XElement for all of the table view definitions
	''' </summary>
	Protected Overrides Function CreateElement() As XElement
		Dim retval = <cw:TableViews/>
		Return retval
	End Function

	'--------------------------------------------------------------------------------------------------------------------------
	Public Overrides Function ToString() As String
		' Requires a ModeSection ancestor. For example, a mode shown as "Default" gives "Default /
		' Table Views".
		Return String.Format("{0} / Table Views", FindParent(Of ModeSection)().DisplayName)
	End Function
#End Region
End Class
End Namespace
