' Closes either every open document or the one document the command names. When the closed
' document was not the active one, it re-activates the document that was active before, by its
' file name and without a rebuild. A named document that is not open raises an error instead of
' being ignored.
Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Namespace SolbeLia.SolidWorks.CadSession
	Public Class CloseDocumentCommandImplementation
		Inherits DocumentCommandImplementation

		Friend Sub New (info as DocumentCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim filename = IO.Path.GetFileName (EffectiveFileName)

			' CloseAll skips the file-name lookup entirely, so the command's file name plays no
			' part in that case.
			If CType (Command, CloseDocumentCommand).CloseAll Then
				Context.SolidWorks.CloseAllDocuments (True)
				Exit Sub
			End If

			Dim doThrow = False

			Dim currentModel = MyBase.GetActiveModel

			Dim currentModelName As String = String.Empty
			If Not currentModel Is Nothing Then
				currentModelName = Path.GetFileName (currentModel.GetPathName)
				' Only file names are compared, ignoring case and directories. With no active
				' model, doThrow stays False and nothing is re-activated later.
				If Not currentModelName.Equals (filename,
					StringComparison.InvariantCultureIgnoreCase) Then

					doThrow = True
				End If
			End If

			Dim doc = Context.SolidWorks.GetOpenDocument (filename)
			If doc Is Nothing Then Throw New InvalidOperationException (
				String.Format (
					"Failed to close document {0}: document is not open in SolidWorks.",
					filename
				)
			)

			' QuitDoc is given the open document's title rather than the file name used to find
			' it.
			filename = doc.GetTitle
			Context.SolidWorks.QuitDoc (filename)

			Dim errors As Integer
			If doThrow Then Context.SolidWorks.ActivateDoc3 (
				currentModelName,
				False,
				CInt (swRebuildOnActivation_e.swDontRebuildActiveDoc),
				errors
			)
		End Sub
	End Class
End Namespace
