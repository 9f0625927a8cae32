' Applies the configured variable's default value on each selected item that is not skipped. The
' section's value source is put in place only for the duration of that call.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class ApplyDefaultValueCustomActionStep
		Inherits TypedCustomActionStep(Of ApplyDefaultValueActionStepSection)

		Public Sub New(ByVal section As ApplyDefaultValueActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

			MyBase.Execute(context, token)

			Dim application As Application = context.Application
			Dim variable = Me.Section.Variable
			' If no variable is configured, one error is reported and no item is touched.
			If variable Is Nothing Then
				application.SubmitError("Failed to run step {0}: variable is not selected.", Me.Section.DisplayName)

			Else
				For Each item In context.Selections
					If context.SkipExecutionFor(item) Then Continue For
					Dim proxy = item.Item(variable.Id)
					If proxy Is Nothing Then
						' The error is reported for this item only, and the loop goes on to the
						' next item.
						application.SubmitError("Failed to clear variable on {0}: variable does not exist.", item.Id)
					Else
						' Overrides the value sources of the variable and its custom property
						' targets. Disposing the object puts the old value sources back.
						Using New VariableValueSourceHack(proxy, Me.Section.ValueSource)

							proxy.ApplyDefaultValue(True)
						End Using
					End If
				Next
			End If
		End Sub
	End Class
End Namespace
