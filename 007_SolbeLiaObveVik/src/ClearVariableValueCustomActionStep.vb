' Sets the configured variable to Nothing on each selected item that is not skipped. The section's
' value source is applied only while the value is cleared.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class ClearVariableValueCustomActionStep
		Inherits TypedCustomActionStep(Of ClearVariableValueActionStepSection)

		Public Sub New(ByVal section As ClearVariableValueActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

			MyBase.Execute(context, token)

			Dim application As Application = context.Application
			Dim variable = Me.Section.Variable
			' If no variable is configured, one error is reported and no item is processed.
			If variable Is Nothing Then
				application.SubmitError("Failed to run step {0}: variable is not selected.", Me.Section.DisplayName)

			Else
				For Each item In context.Selections
					If context.SkipExecutionFor(item) Then Continue For
					Dim proxy = item.Item(variable.Id)
					If proxy Is Nothing Then
						' Items that lack the variable are reported one by one and do not stop the
						' loop.
						application.SubmitError("Failed to clear variable on {0}: variable does not exist.", item.Id)
					Else
						' The override ends when the Using block ends, so the old value sources
						' come back even if the assignment throws.
						Using New VariableValueSourceHack(proxy, Me.Section.ValueSource)

							proxy.Value = Nothing
						End Using
					End If
				Next
			End If
		End Sub
	End Class
End Namespace
