' Built-in, parameterless section that ExcelExportSection adds as its top-level variables child;
' its new element is an empty ExcelExportTopLevelVariables tag with no Id attribute.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	Public Class ExcelExportTopLevelVariablesSection
		Inherits BuiltinProfileSection

#Region "Constructors"

		Friend Sub New(ByVal e As XElement)
			MyBase.New(e)
		End Sub

		Friend Sub New()
		End Sub

#End Region 'Constructors

		Protected Overrides Function CreateElement() As XElement
			Return <cw:ExcelExportTopLevelVariables/>
		End Function

	End Class

End Namespace
