' Opens the command's resolved file as a document. On failure it reports the load errors and
' warnings from the document specification, and it can optionally maximize the document's first
' view.
Namespace SolbeLia.SolidWorks.CadSession
	Public Class OpenDocumentCommandImplementation
		Inherits DocumentCommandImplementation

		Friend Sub New (info as SolbeLia.Interfaces.Cad.DocumentCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub

		''' <summary>
		''' Opens the document silently and makes it the active one; a document that is already open is
		''' activated.
		''' </summary>
		Public Overrides Sub Execute (token As System.Threading.CancellationToken)
			Dim fileName = EffectiveFileName
			' Checking first gives a FileNotFoundException naming the path, rather than an open
			' failure.
			If Not System.IO.File.Exists (fileName) Then
				Throw New System.IO.FileNotFoundException ("Failed to open document: file not found: " & fileName, fileName)
			End If

			Dim spec = CType (Context.SolidWorks.GetOpenDocSpec (fileName), Global.SolidWorks.Interop.sldworks.DocumentSpecification)
			' A silent specification suppresses dialogs. After OpenDoc7, its Error and Warning
			' fields hold the load results that are reported below.
			spec.Silent = True
			Dim doc = Context.SolidWorks.OpenDoc7 (spec)
			If doc Is Nothing Then
				Throw New SolbeLia.Interfaces.Cad.OpeningDocumentFailedException (String.Format (
					"Failed to open document {0}, errors: {1}, warnings: {2}", fileName,
					CType (spec.Error, Global.SolidWorks.Interop.swconst.swFileLoadError_e),
					CType (spec.Warning, Global.SolidWorks.Interop.swconst.swFileLoadWarning_e)))
			End If

			' Only the first model view of the opened document is maximized.
			If CType (Command, SolbeLia.Interfaces.Cad.OpenDocumentCommand).MaximizeWindow Then
				CType (doc.GetFirstModelView (), Global.SolidWorks.Interop.sldworks.ModelView).FrameState = CInt (Global.SolidWorks.Interop.swconst.swWindowState_e.swWindowMaximized)
			End If
		End Sub
	End Class
End Namespace
