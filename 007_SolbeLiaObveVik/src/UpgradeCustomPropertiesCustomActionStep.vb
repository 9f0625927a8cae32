' Upgrades custom properties on the document behind each selected item that is not skipped, but
' only where that document is a part.
Namespace SolbeLia.ObveVik
	Public Class UpgradeCustomPropertiesCustomActionStep
		Inherits TypedCustomActionStep(Of UpgradeCustomPropertiesActionStepSection)

		Public Sub New(ByVal section As UpgradeCustomPropertiesActionStepSection)
			MyBase.New(section)
		End Sub

		Friend Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As Threading.CancellationToken)

			MyBase.Execute(context, token)

			For Each item In context.Selections
				If context.SkipExecutionFor(item) Then Continue For
				' The null-conditional chain gives Nothing when there is no BOM row, referenced
				' document or document. Such items are skipped without an error.
				Dim document = item.InternalBomRow?.ReferencedDocument?.Document
				If Not document Is Nothing AndAlso document.Context.ContextType = Interfaces.Cad.DocumentContextType.Part Then
					' The section decides whether assembly components are upgraded as well.
					document.UpgradeCustomProperties(Me.Section.UpgradeAssemblyComponents)
				End If
			Next
		End Sub
	End Class
End Namespace
