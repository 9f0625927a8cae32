' Saves the active document silently, optionally together with its referenced documents. With no
' file name it saves in place. Otherwise it saves as the resolved path, creating its directory if
' asked. When drawings are included, a drawing beside the old model is copied beside the new one
' and re-pointed at the new model through a file-system document context.
Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Namespace SolbeLia.SolidWorks.CadSession
	Public Class SaveDocumentAsCommandImplementation
		Inherits DocumentCommandImplementation

		Friend Sub New (info As DocumentCommand, context As DocumentContext)
			MyBase.New (info, context)
		End Sub

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim doc = MyBase.GetActiveModel
			If doc Is Nothing Then Throw New InvalidOperationException (
				"No active document."
			)

			Dim cmd = CType (Command, SaveDocumentAsCommand)

			Dim options As swSaveAsOptions_e = swSaveAsOptions_e.swSaveAsOptions_Silent
			If cmd.SaveReferencedDocuments Then
				options = options Or swSaveAsOptions_e.swSaveAsOptions_SaveReferenced
			End If

			Dim errors, warnings As Integer
			' The in-place save happens whenever FileName is empty. Its errors and warnings are
			' not checked.
			If String.IsNullOrEmpty (Command.FileName) Then
				doc.Save3 (
					CInt (options),
					errors,
					warnings
				)
				Return
			End If

			If cmd.CreateDirectory Then
				Dim di = IO.Path.GetDirectoryName (EffectiveFileName)
				If Not IO.Directory.Exists (di) Then IO.Directory.CreateDirectory (di)
			End If

			' The old path is read before SaveAs4, because CopyDrawing needs the model's previous
			' location to find the drawing and the reference to replace.
			Dim oldModelPath = doc.GetPathName
			Dim saved = doc.SaveAs4 (
				EffectiveFileName,
				CInt (swSaveAsVersion_e.swSaveAsCurrentVersion),
				CInt (options),
				errors,
				warnings
			)
			If Not saved Then Throw New InvalidOperationException (
				"Save as failed with error code " & errors & "."
			)

			If cmd.IncludeDrawings Then CopyDrawing (oldModelPath, EffectiveFileName)
		End Sub

		''' <summary>
		''' The drawing is found by swapping the model's extension. For example, "C:\a\part.sldprt"
		''' and "D:\b\new.sldprt" copy "C:\a\part.&lt;drw&gt;" over any "D:\b\new.&lt;drw&gt;". If
		''' no drawing exists there, nothing happens.
		''' </summary>
		Private Sub CopyDrawing (originalModelPath As String, newModelPath As String)
			Dim drwExt = Context.GetFileExtension (DocumentType.Drawing)

			Dim drwPath = IO.Path.ChangeExtension (originalModelPath, drwExt)

			If IO.File.Exists (drwPath) Then
				Dim newDrwPath = IO.Path.ChangeExtension (newModelPath, drwExt)
				IO.File.Copy (
					drwPath,
					newDrwPath,
					True
				)

				Using doc = Context.ContextService.
						GetContext (DocumentContextType.FileSystem).
						GetDocument (newDrwPath)

					' The copied drawing still references the old model, so it is opened,
					' re-pointed, saved and closed, in that order.
					doc.OpenConnection (False)
					doc.ReplaceReferencedDocument (originalModelPath, newModelPath)
					doc.Save
					doc.CloseConnection
				End Using
			End If
		End Sub
	End Class
End Namespace
