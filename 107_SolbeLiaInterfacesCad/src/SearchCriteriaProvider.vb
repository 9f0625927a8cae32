' Lists the members of three PDMWorks enums, ordered by name. Each list is fetched with an empty
' prefix and then passed with the pdmw prefix to EnumHelper.RemoveEnumPrefix. The result of that
' call is not used, so the same sequence object is returned.
Imports SolbeLia.Interfaces.Application

Public Class SearchCriteriaProvider

	Private Const SW_ENUM_PREFIX = "pdmw"

	Public Shared Function GetOperations() As IEnumerable(Of EnumValue)
		Dim results As IEnumerable(Of EnumValue) = EnumHelper.GetEnumsOrderedByName(Of PDMWorks.Interop.pdmworks.PDMWAndOr)("")
		EnumHelper.RemoveEnumPrefix(results, SW_ENUM_PREFIX)
		Return results
	End Function

	Public Shared Function GetPropertyTypes() As IEnumerable(Of EnumValue)
		Dim results As IEnumerable(Of EnumValue) = EnumHelper.GetEnumsOrderedByName(Of PDMWorks.Interop.pdmworks.PDMWPropertyType)("")
		EnumHelper.RemoveEnumPrefix(results, SW_ENUM_PREFIX)
		Return results

	End Function

	Public Shared Function GetConditionTypes() As IEnumerable(Of EnumValue)
		Dim results As IEnumerable(Of EnumValue) = EnumHelper.GetEnumsOrderedByName(Of PDMWorks.Interop.pdmworks.PDMWConditionType)("")
		EnumHelper.RemoveEnumPrefix(results, SW_ENUM_PREFIX)
		Return results
	End Function

End Class
