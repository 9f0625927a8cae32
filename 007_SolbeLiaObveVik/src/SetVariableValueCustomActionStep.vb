' Sets the configured variable on each selected item that is not skipped to the constant value
' from the section. The section's value source is in place only while the value is assigned.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class SetVariableValueCustomActionStep
		Inherits TypedCustomActionStep(Of SetVariableValueActionStepSection)

		Public Sub New(ByVal section As SetVariableValueActionStepSection)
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
						' An item without the variable is reported by Id and then skipped.
						application.SubmitError("Failed to set variable value on {0}: variable does not exist.", item.Id)
					Else
						' The override is undone when the Using block ends, even if the assignment
						' throws.
						Using New VariableValueSourceHack(proxy, Me.Section.ValueSource)

							proxy.Value = Me.Section.Value
						End Using
					End If
				Next
			End If
		End Sub
	End Class
End Namespace
