' Holds an action-step class whose only work shown is passing its section to the platform document
' action-step base class; no state of its own lives here.
Namespace SolbeLia.ObveVik
	''' <summary>
	''' Create in PdmDocumentActionStepImplementation returns this class for a
	''' FetchDrawingActionStepSection.
	''' </summary>
	Public Class PdmFetchDrawingActionStepImplementation
		Inherits PlatformDocumentActionStepImplementation
		''' <summary>
		''' Friend keeps construction inside this assembly; the section is passed on unchanged, so
		''' the base class owns it.
		''' </summary>
		Friend Sub New(section As ConnectionDocumentActionStepSection)
			MyBase.New(section)
		End Sub
		
		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As System.Threading.CancellationToken)
			Throw New NotImplementedException("ToDo: Implement Fetch Drawing Action for SolidWorks PDM")
		End Sub
		
	End Class
End Namespace
