' Hides annotations that are both visible and dangling in every view of the active drawing.
' Execute walks the view chain from GetFirstView through GetNextView, tests each view's
' annotations with IsVisible and hides them with Hide, then redraws once at the end.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Hides dangling annotations in an active drawing.
	''' </summary>
	Public Class HideDanglingAnnotationsCommandImplementation

		Inherits ModelingCommandImplementation(Of HideDanglingAnnotationsCommand)

		Friend Sub New(ByVal info As HideDanglingAnnotationsCommand, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Runs the command
		''' </summary>
		Public Overrides Sub Execute(
			ByVal token As System.Threading.CancellationToken)

			Dim doc As ModelDoc2 = Me.GetActiveModel()
			Dim annotation As Annotation

			If doc Is Nothing Then
				Throw New NoActiveDocumentException()
			End If

			Dim tempView As SolidWorksAlias.View
			Dim tempAnnotations As Object

			tempView = CType(doc, DrawingDoc).GetFirstView()
			Do While (Not (tempView Is Nothing))
				tempAnnotations = tempView.GetAnnotations()
				' A view with no annotations returns Nothing and is skipped rather than
				' enumerated.
				If tempAnnotations IsNot Nothing Then
					For Each annotation In tempAnnotations
						If IsVisible(annotation) AndAlso (annotation.IsDangling() = True) Then
							Hide(annotation)
						End If
					Next
				End If
				tempView = tempView.GetNextView()
			Loop

			' One redraw after all changes, rather than one per hidden annotation.
			doc.GraphicsRedraw2()
		End Sub

		Private Function IsVisible(ByVal annotation As Annotation) As Boolean
			Return annotation.Visible() = 1
		End Function

		Private Sub Hide(ByVal annotation As Annotation)
			annotation.Visible = 3
		End Sub

	End Class
End Namespace
