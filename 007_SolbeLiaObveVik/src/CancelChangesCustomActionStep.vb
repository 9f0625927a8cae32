' Calls CancelCanges on each selected item, except items the context marks to be skipped.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class CancelChangesCustomActionStep
		Inherits TypedCustomActionStep(Of CancelChangesActionStepSection)

		Public Sub New(ByVal section As CancelChangesActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)
			MyBase.Execute(context, token)

			Dim application As Application = context.Application

			For Each item In context.Selections
				' A skipped item keeps its pending changes. The loop continues with the other
				' items.
				If context.SkipExecutionFor(item) Then Continue For
				item.CancelCanges()
			Next

		End Sub
	End Class
End Namespace
