' Calls ApplyChanges on each selected item, except items the context marks to be skipped.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
	Public Class ApplyChangesCustomActionStep
		Inherits TypedCustomActionStep(Of ApplyChangesActionStepSection)

		Public Sub New(ByVal section As ApplyChangesActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

			MyBase.Execute(context, token)

			Dim application As Application = context.Application
			For Each item In context.Selections
				' A skipped item gets no call. The other items are still processed.
				If context.SkipExecutionFor(item) Then Continue For
				item.ApplyChanges()
			Next
		End Sub
	End Class
End Namespace
