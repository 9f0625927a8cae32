' Writes a value that was stored earlier in the context under this section's Id into the target
' variable of each selected item that is not skipped. The value comes from StoreValue calls with
' the same key, such as those made by StoreVariableValueCustomActionStep. Every item reads the
' same key, and the section's value source applies only during the write.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class RestoreVariableValueCustomActionStep
		Inherits TypedCustomActionStep(Of CopyVariableValueActionStepSection)

		''' <summary>
		''' The constructor is Friend, not Public.
		''' </summary>
		Friend Sub New(ByVal section As CopyVariableValueActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

			MyBase.Execute(context, token)

			Dim application As Application = context.Application
			Dim variable = Me.Section.TargetVariable
			If variable Is Nothing Then
				application.SubmitError("Failed to run step {0}: target variable is not selected.", Me.Section.DisplayName)

			Else
				For Each item In context.Selections
					If context.SkipExecutionFor(item) Then Continue For
					Dim identifier As String = Me.Section.Id
					' The value is read before the item's variable is checked. RestoreValue returns
					' a string, so the variable always receives a string.
					Dim value = context.RestoreValue(identifier)
					Dim proxy = item.Item(variable.Id)
					If proxy Is Nothing Then
						' The value already read is discarded for this item.
						application.SubmitError("Failed to restore variable value on {0}: variable does not exist.", item.Id)
					Else
						Using New VariableValueSourceHack(proxy, Me.Section.ValueSource)

							proxy.Value = value
						End Using
					End If
				Next
			End If
		End Sub
	End Class
End Namespace
