' Runs a workflow activity from the current mode as an action step. The selections are added to
' the application's command-line arguments, and those arguments are passed to the workflow. The
' activity is looked up by the section's activity Id. If no activity matches, the step does
' nothing and reports nothing.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
	Public Class ActivityCustomActionStep
		Inherits TypedCustomActionStep(Of ActivityActionStepSection)

		Public Sub New(ByVal section As ActivityActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

			MyBase.Execute(context, token)

			Dim arguments = context.Application.CommandLineArguments
			arguments("Selections") = context.Selections

			Dim application = context.Application
			' The handler ignores the success flag, the message and the result. It only reports
			' that the run completed.
			Dim completionHandler = Sub(runSucceeded As Boolean, message As String, result As IDictionary(Of String, Object))
										application.SubmitInfo(Me, "Completed running workflow")
									End Sub

			Dim activity = context.Mode.Activities.Item(Section.Activity.Id)
			If activity IsNot Nothing Then
				context.Mode.Application.SubmitInfo(Me, "Starting running workflow")
				' The progress form is suppressed, and the step's cancellation token is passed on
				' to the workflow run.
				context.Mode.RunWorkflowActivity(
						activity:=activity,
						createdByFeature:=Section.CreatedByFeature,
						arguments:=arguments,
						completionHandler:=completionHandler,
						cancellationToken:=token,
						showProgressEditForm:=False)
			End If

		End Sub
	End Class
End Namespace
