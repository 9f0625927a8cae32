' Two activities that act on documents through the running implementation.
' ReplaceSelectedComponent swaps the selection in the active document for another file's active
' configuration. DisconnectDocument closes the connection of the bound document's loaded document.
' Both return early when cancellation is pending, and both throw when their required document
' input is Nothing.
Imports System.Activities
Imports System.ComponentModel

Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

	<ActivityGroup("Interact with Documents")>
	Public Class ReplaceSelectedComponent
		Inherits ObveVikActivityBase


		''' <summary>
		''' New document to which current selection should be replaced.
		''' </summary>
		<RequiredArgument()>
		<Description("New document to which current selection should be replaced.")>
		Public Property NewDocument As InArgument(Of IDocument)

		Protected Overrides Sub Execute(context As NativeActivityContext)
			Dim t As ObveVikImplementation = GetObveVik(context)
			If t IsNot Nothing AndAlso t.IsCancellationRequested Then
				Exit Sub
			End If

			MyBase.Execute(context)
			If Not IsEnabled.[Get](context) Then
				MyBase.OnCompleted(context)
				Return
			End If

			' The target is the implementation's active document; without one the activity throws.
			Dim currentDocument = t?.DocumentManagerMode.ActiveDocument.Document
			If currentDocument Is Nothing Then
				Throw New InvalidOperationException("Failed to replace component: no active document.")
			End If

			Dim newDocumentReference = CType(Me.NewDocument.[Get](context), DocumentReference)
			If newDocumentReference Is Nothing Then
				Throw New InvalidOperationException("Failed to replace component: new document is not defined.")
			End If

			' The new document is read only when not already loaded, because its active
			' configuration name is needed next.
			If newDocumentReference.Document Is Nothing Then
				newDocumentReference.Read(Nothing, False)
			End If

			' Path and configuration name are taken before any Close, since the document is not
			' used again afterwards.
			Dim newDocumentPath = newDocumentReference.FullPath
			Dim newDocumentConfiguationName = newDocumentReference.Document.ActiveConfigurationName
			' Only documents in the referenced-document context are closed here; other contexts
			' stay open.
			If newDocumentReference.Document.Context.ContextType = Interfaces.Cad.DocumentContextType.ReferencedDocument Then
				newDocumentReference.Document.Close()
			End If

			' False limits the replacement to the selected instance, and True reattaches mates.
			currentDocument.ReplaceComponents(newDocumentPath, newDocumentConfiguationName, False, True)

			MyBase.OnCompleted(context)
		End Sub

	End Class

	<ActivityGroup("Interact with Documents")>
	Public Class DisconnectDocument
		Inherits ObveVikActivityBase

		''' <summary>
		''' Document to be disconnected.
		''' </summary>
		<RequiredArgument()>
		<Description("Document to be disconnected.")>
		Public Property Document As InArgument(Of IDocument)

		''' <summary>
		''' With cancellation requested, nothing runs and OnCompleted is not called.
		''' </summary>
		Protected Overrides Sub Execute(context As NativeActivityContext)
			Dim t As ObveVikImplementation = GetObveVik(context)
			If t IsNot Nothing AndAlso t.IsCancellationRequested Then
				Exit Sub
			End If

			MyBase.Execute(context)
			If Not IsEnabled.[Get](context) Then
				MyBase.OnCompleted(context)
				Return
			End If

			Dim reference = CType(Me.Document.[Get](context), DocumentReference)
			If reference Is Nothing Then
				Throw New InvalidOperationException("Failed to replace component: new document is not defined.")
			End If

			' An unloaded document has no connection, so only the activity's completion happens.
			If reference.Document IsNot Nothing Then
				reference.Document.CloseConnection()
			End If

			MyBase.OnCompleted(context)
		End Sub

	End Class

End Namespace
