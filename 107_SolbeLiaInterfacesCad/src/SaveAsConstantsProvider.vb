' Lists the SolidWorks save-as option and save-as version enum members through EnumHelper, ordered
' by name, giving EnumHelper a name prefix for each enum.
Imports SolbeLia.Interfaces.Application
Public Class SaveAsConstantsProvider

	Public Shared Function GetSaveAsOptions() As IEnumerable(Of EnumValue)
		Return EnumHelper.GetEnumsOrderedByName(Of SolidWorks.Interop.swconst.swSaveAsOptions_e)("swSaveAsOptions_")
	End Function

	Public Shared Function GetSaveAsVersions() As IEnumerable(Of EnumValue)
		Return EnumHelper.GetEnumsOrderedByName(Of SolidWorks.Interop.swconst.swSaveAsVersion_e)("swSaveAs")
	End Function

End Class
