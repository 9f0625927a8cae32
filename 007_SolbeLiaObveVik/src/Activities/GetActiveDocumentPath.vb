' Reads the file path of the document that is active in SOLIDWORKS and writes it to Result. The
' path comes from the document context service that the host application registers. A missing
' service or a missing SOLIDWORKS context raises an error rather than producing an output.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities

	<ActivityGroup("SOLIDWORKS Native")>
	Public Class GetActiveDocumentPath
		Inherits ObveVikActivityBase

		<Category("Output")>
		<Description("Returns active document path or empty string if no active document.")>
		Public Property Result As OutArgument(Of String)

		Protected Overrides Sub Execute(context As NativeActivityContext)
			' A cancelled run returns before the base Execute and before OnCompleted, so Result is
			' never written.
			If IsCancellationRequested(context) Then
				Return
			End If
			MyBase.Execute(context)

			' When the activity is disabled, it completes without touching Result.
			If Not IsEnabled.Get(context) Then
				OnCompleted(context)
				Return
			End If

			Dim contextService = GetObveVik(context).DocumentManagerMode.Application.GetService(Of IDocumentContextService)()
			If contextService Is Nothing Then
				Throw New InvalidOperationException("Failed to run macro: document context service is not initialized properly.")
			End If

			' Only the SOLIDWORKS context is requested; other document contexts the service may
			' hold are ignored.
			Dim cadApp = contextService.GetContext(DocumentContextType.Solidworks)
			If cadApp Is Nothing Then
				Throw New InvalidOperationException("Failed to run macro: SolidWorks is not running or initialized properly.")
			End If

			' The value is passed through as returned, with no check for null or empty.
			Dim path = cadApp.ActiveDocumentPath
			Result.Set(context, path)

			OnCompleted(context)
		End Sub

	End Class
End Namespace
