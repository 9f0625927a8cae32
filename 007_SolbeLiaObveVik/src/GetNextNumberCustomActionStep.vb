' Sets the configured variable on each selected item that is not skipped, using the next number
' from the section's number generator. The value source override is active only during that
' assignment. A missing variable is reported once. The generator checks, however, sit inside the
' loop.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class GetNextNumberCustomActionStep
		Inherits TypedCustomActionStep(Of GetNextNumberCustomActionStepSection)

		Public Sub New(ByVal section As GetNextNumberCustomActionStepSection)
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
					Dim proxy = item.Item(variable.Id)
					If proxy Is Nothing Then
						application.SubmitError("Failed to set variable value on {0}: variable does not exist.", item.Id)
					Else
						' This check runs for each item that has the variable, so a missing
						' generator reports one error per item, not one per run.
						If Section.NumberGenerator Is Nothing Then
							application.SubmitError("Failed to run step {0}: number generator is not selected.", Me.Section.DisplayName)

						Else
							' CreateGenerator is called again for every item, so each item gets a
							' generator instance of its own.
							Dim numberGenerator As NumberGenerator.NumberGeneratorBase = Me.Section.NumberGenerator.CreateGenerator
							If numberGenerator Is Nothing Then
								application.SubmitError("Failed to run step {0}: number generator is not selected.", Me.Section.DisplayName)

							Else
								Using New VariableValueSourceHack(proxy, Me.Section.ValueSource)

									proxy.Value = numberGenerator.GetNextNumber()
								End Using
							End If
						End If
					End If
				Next
			End If

		End Sub
	End Class
End Namespace
