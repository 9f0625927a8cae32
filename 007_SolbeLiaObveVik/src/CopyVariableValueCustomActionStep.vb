' Copies one variable's value into another variable on each selected item that is not skipped.
' Both variables must be configured: the source is checked first, then the target, and either one
' missing reports a single error and processes no item. Unlike the other value steps, no value
' source override is applied here.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class CopyVariableValueCustomActionStep
		Inherits TypedCustomActionStep(Of CopyVariableValueActionStepSection)

		Public Sub New(ByVal section As CopyVariableValueActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

			MyBase.Execute(context, token)

			Dim application As Application = context.Application
			Dim sourceVariable = Me.Section.Variable
			If sourceVariable Is Nothing Then
				application.SubmitError("Failed to run step {0}: source variable is not selected.", Me.Section.DisplayName)

			Else

				Dim targetVariable = Me.Section.TargetVariable
				If targetVariable Is Nothing Then
					application.SubmitError("Failed to run step {0}: target variable is not selected.", Me.Section.DisplayName)

				Else

					For Each item In context.Selections
						If context.SkipExecutionFor(item) Then Continue For
						Dim sourceProxy = item.Item(sourceVariable.Id)
						' When the source is missing, the target is not even looked up, so each
						' item reports at most one error.
						If sourceProxy Is Nothing Then
							application.SubmitError("Failed to copy variable {0} value on {1}: source variable does not exist.", sourceVariable.DisplayName, item.Id)
						Else
							Dim targetProxy = item.Item(targetVariable.Id)
							If targetProxy Is Nothing Then
								' The message names the source variable even though it is the
								' target that is missing on this item.
								application.SubmitError("Failed to copy variable {0} value on {1}: target variable does not exist.", sourceVariable.DisplayName, item.Id)
							Else
								' The value is assigned as-is. Both proxies keep their current
								' value sources.
								targetProxy.Value = sourceProxy.Value
							End If
						End If
					Next

				End If

			End If
		End Sub
	End Class
End Namespace
