' Saves the configured variable's value from each selected item that is not skipped into the
' context, under this section's Id. A restore step reads the value back with the same key. The
' variable itself is not changed.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class StoreVariableValueCustomActionStep
		Inherits TypedCustomActionStep(Of CopyVariableValueActionStepSection)

		Friend Sub New(ByVal section As CopyVariableValueActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

			MyBase.Execute(context, token)

			Dim application As Application = context.Application
			Dim variable = Me.Section.Variable
			If variable Is Nothing Then
				application.SubmitError("Failed to run step {0}: variable is not selected.", Me.Section.DisplayName)

			Else
				For Each item In context.Selections
					If context.SkipExecutionFor(item) Then Continue For
					' The key depends only on the section, not on the item. Every item in one run
					' stores under the same identifier.
					Dim identifier As String = Me.Section.Id
					Dim proxy = item.Item(variable.Id)
					If proxy Is Nothing Then
						' The error is reported for this item only. Nothing is stored for it.
						application.SubmitError("Failed to store variable value on {0}: variable does not exist.", item.Id)
					Else
						context.StoreValue(identifier, proxy.Value)
					End If
				Next
			End If
		End Sub
	End Class
End Namespace
