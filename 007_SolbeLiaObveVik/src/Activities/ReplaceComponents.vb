' Replaces components in an assembly document with another file and reports the outcome in Result.
' The new path, configuration name, replace-all flag and reattach-mates flag are read from
' arguments. They are passed unchanged to the document's ReplaceComponents.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

	<ActivityGroup("Interact with Documents")>
	Public Class ReplaceComponents
		Inherits DocumentActivity


		''' <summary>
		''' New component file path.
		''' </summary>
		<Category("Input")>
		<Description("New component file path.")>
		Public Property NewPath As New InArgument(Of String)(New VisualBasicValue(Of String)())

		''' <summary>
		''' Name of the configuration to replace. Empty if to use default.
		''' </summary>
		<Category("Input")>
		<Description("Name of the configuration to replace. Empty if to use default.")>
		Public Property ConfigurationName As New InArgument(Of String)(New VisualBasicValue(Of String)())

		''' <summary>
		''' Replace all instances vs the selected instance in the assembly.
		''' </summary>
		<Category("Input")>
		<Description("Replace all instances vs the selected instance in the assembly.")>
		Public Property ReplaceAllInstances As New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("True"))

		''' <summary>
		''' Reattach mates.
		''' </summary>
		<Category("Input")>
		<Description("Reattach mates.")>
		Public Property ReattachMates As New InArgument(Of Boolean)(New VisualBasicValue(Of Boolean)("True"))

		''' <summary>
		''' Result.
		''' </summary>
		<Category("Output")>
		<Description("Result.")>
		Public Property Result As OutArgument(Of Boolean)

		''' <summary>
		''' With cancellation requested, nothing runs and OnCompleted is not called.
		''' </summary>
		Protected Overrides Sub Execute(context As NativeActivityContext)
			Dim t As ObveVikImplementation = GetObveVik(context)
			If t Is Nothing OrElse Not t.CancellationToken.IsCancellationRequested Then
				MyBase.Execute(context)
				If Not IsEnabled.[Get](context) Then
					MyBase.OnCompleted(context)
					Return
				End If

				Dim reference As DocumentReference

				reference = CType(Me.Document.[Get](context), DocumentReference)

				' Only loaded assembly documents are changed. For anything else Result is left
				' unset, though the activity still completes.
				If reference IsNot Nothing AndAlso reference.Document IsNot Nothing AndAlso reference.IsAssembly Then
					Dim newPathValue = Me.NewPath.[Get](context)
					Dim configurationNameValue = Me.ConfigurationName.[Get](context)
					Dim replaceAllInstancesValue = Me.ReplaceAllInstances.[Get](context)
					Dim reattachMatesValue = Me.ReattachMates.[Get](context)

					' The argument order is path, configuration name, replace all instances, then
					' reattach mates.
					Dim replaceResult = reference.Document.ReplaceComponents(newPathValue, configurationNameValue, replaceAllInstancesValue, reattachMatesValue)

					' Result carries the Boolean returned by the document call.
					Me.Result.[Set](context, replaceResult)
				End If

				MyBase.OnCompleted(context)
			End If
		End Sub

	End Class

End Namespace
