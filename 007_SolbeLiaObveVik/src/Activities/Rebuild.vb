' Two document activities that each call one operation on the bound document and then complete.
' Rebuild passes its force flag to the document's Rebuild. ResolveLightweightComponents calls the
' document's resolve operation. It tolerates documents that do not implement that operation.
Imports System.Activities
Imports System.ComponentModel

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

	''' <summary>
	''' Rebuild
	''' </summary>
	<ActivityGroup("Interact with Documents")>
	Public Class Rebuild
		Inherits DocumentActivity

		''' <summary>
		''' If set to True, causes Force Rebuild to be instead of regular Rebuild.
		''' </summary>
		<Category("Behavior")>
		<Description("If set to True, causes Force Rebuild to be instead of regular Rebuild.")>
		Public Property UseForceRebuild As Boolean = False

		''' <summary>
		''' UseForceRebuild is a plain property, not an argument, so it is fixed when the workflow
		''' is built.
		''' </summary>
		Protected Overrides Sub Execute(context As NativeActivityContext)
			MyBase.Execute(context)
			If Not IsEnabled.[Get](context) Then
				MyBase.OnCompleted(context)
				Return
			End If

			Dim reference As DocumentReference

			reference = CType(Me.Document.[Get](context), DocumentReference)

			' A missing reference or an unloaded document is passed over silently, and the
			' activity still completes.
			If reference IsNot Nothing AndAlso reference.Document IsNot Nothing Then
				reference.Document.Rebuild(Me.UseForceRebuild)
			End If

			MyBase.OnCompleted(context)
		End Sub

	End Class

	''' <summary>
	''' ResolveLightweightComponents
	''' </summary>
	<ActivityGroup("Interact with Documents")>
	Public Class ResolveLightweightComponents
		Inherits DocumentActivity

		''' <summary>
		''' If set to True, causes Force Rebuild to be instead of regular Rebuild.
		''' </summary>
		<Category("Behavior")>
		<Description("If set to True, causes Force Rebuild to be instead of regular Rebuild.")>
		Public Property UseForceRebuild As Boolean = False

		Protected Overrides Sub Execute(context As NativeActivityContext)
			MyBase.Execute(context)
			If Not IsEnabled.[Get](context) Then
				MyBase.OnCompleted(context)
				Return
			End If

			Dim reference As DocumentReference

			reference = CType(Me.Document.[Get](context), DocumentReference)

			If reference IsNot Nothing AndAlso reference.Document IsNot Nothing Then
				' Only NotImplementedException is traced and swallowed, so the workflow continues.
				' Any other exception propagates.
				Try
					reference.Document.ResolveLightweightComponents()
				Catch nex As NotImplementedException
					Trace.WriteLine(nex, "Activities")
				End Try
			End If

			MyBase.OnCompleted(context)
		End Sub

	End Class

End Namespace
