' Runs a list of child activities while document events are switched off, then switches them back
' on. The children are held in a private Sequence that is registered as an implementation child.
' Execute disables the events and schedules that sequence, with callbacks for both normal
' completion and fault.
Imports System.Activities.Presentation
Imports System.Activities.Statements
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

	<ActivityGroup("Interact with ObveVik")>
	<System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.IgnoreDocumentEventsDesigner, SolbeLia.ObveVik.Activities")>
	Public Class IgnoreDocumentEvents
		Inherits ObveVikActivityBase

		''' <summary>
		''' This Sequence is created once per activity definition and is shared by every run of this
		''' activity.
		''' </summary>
		Private ReadOnly _InnerSequence As New System.Activities.Statements.Sequence()

		Public ReadOnly Property Activities As System.Collections.ObjectModel.Collection(Of System.Activities.Activity)
			Get
				Return Me._InnerSequence.Activities
			End Get
		End Property

		Protected Overrides Sub CacheMetadata(
		  metadata As System.Activities.NativeActivityMetadata)

			MyBase.CacheMetadata(metadata)

			' The sequence is registered as an implementation child so that ScheduleActivity may
			' run it.
			metadata.AddImplementationChild(Me._InnerSequence)
		End Sub

		Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
			Dim obveVikImpl = GetObveVik(context)

			If obveVikImpl IsNot Nothing AndAlso
			   obveVikImpl.IsCancellationRequested Then
				Exit Sub
			End If

			MyBase.Execute(context)

			If Not Me.IsEnabled.[Get](context) Then
				Me.OnCompleted(context)
				Exit Sub
			End If

			' These events are enabled again in the OnCompleted override, which runs as the
			' completion callback of the inner sequence, or in OnInnerFaulted if it faults.
			obveVikImpl.DisableDocumentEvents()

			context.ScheduleActivity(Me._InnerSequence, AddressOf Me.OnCompleted, AddressOf Me.OnInnerFaulted)
		End Sub

		Private Sub OnInnerFaulted(
		  faultContext As System.Activities.NativeActivityFaultContext,
		  propagatedException As System.Exception,
		  propagatedFrom As System.Activities.ActivityInstance)

			' The fault is not handled here, so after the events are re-enabled it still
			' propagates to the parent.
			GetObveVik(faultContext).EnableDocumentEvents()
		End Sub

		Protected Overrides Sub OnCompleted(
		  context As System.Activities.NativeActivityContext,
		  activity As System.Activities.ActivityInstance)

			GetObveVik(context).EnableDocumentEvents()

			MyBase.OnCompleted(context, activity)
		End Sub
	End Class

End Namespace
