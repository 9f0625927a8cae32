' A variable input shown as a number-sequence control. It takes all of its behaviour from
' VariableInputSection and changes only the element that a new instance is given.
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Partial Public Class NumberSequenceSection
	Inherits VariableInputSection

#Region "Constructors"
	'------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
		MyBase.New(parent, serializedSection)
	End Sub

	'------------------------------------------------------------------------------------------------------------------------
	Friend Sub New()
	End Sub

	'------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(e As XElement)
		MyBase.New(e)
	End Sub

#End Region

#Region "Overrides"
	'------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Function CreateElement() As XElement
		' Besides a fresh GUID Id, a new control starts with the attribute NewNumberTitle set to
		' "New".
		Dim retval = <cw:NumberSequenceControl Id=<%= System.Guid.NewGuid().ToString() %> NewNumberTitle="New"/>
		Return retval
	End Function
#End Region
End Class
End Namespace
