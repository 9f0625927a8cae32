' Adds a component file to the active assembly. It first activates the component if it is already
' open, and otherwise opens it silently from disk. It then switches back to the assembly, inserts
' the component at the origin, tags it with the command's reference and rebuilds. A non-assembly
' active document, a missing file or a failed open each raise an exception before the assembly is
' changed.
Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Namespace SolbeLia.SolidWorks.CadSession
	Public Class InsertComponentCommandImplementation
		Inherits ModelingCommandImplementation(Of InsertComponentCommand)

		Friend Sub New (info as InsertComponentCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim doc = MyBase.GetActiveModel
			If doc Is Nothing Then Throw New NoActiveDocumentException

			If doc.GetType <> CInt (swDocumentTypes_e.swDocASSEMBLY) Then
				Throw New InvalidDocumentTypeException (
					"Failed to insert component: active document is not assembly document."
				)
			End If

			Dim errors As Integer
			' Activation by bare file name succeeds only when the component is already open. On
			' failure, the activation error is traced and the file is opened from disk instead.
			Dim componentDoc = CType (
				Context.SolidWorks.ActivateDoc2 (
					Path.GetFileName (Command.ComponentFileName),
					True,
					errors
				),
				ModelDoc2
			)
			If componentDoc Is Nothing Then
				Trace.WriteLine (String.Format (
					"Failed to activate document: {0}",
					CType (errors, swActivateDocError_e).ToString
				))
				' The existence check gives a FileNotFoundException naming the path, rather than a
				' generic open failure from OpenDoc7.
				If Not File.Exists (Command.ComponentFileName) Then
					Throw New FileNotFoundException (
						"Failed to insert component: component file not found: " & Command.ComponentFileName,
						Command.ComponentFileName
					)
				End If

				Dim spec As DocumentSpecification = CType (
					Context.SolidWorks.GetOpenDocSpec (
						Command.ComponentFileName
					),
					DocumentSpecification
				)
				spec.Silent = True

				componentDoc = Context.SolidWorks.OpenDoc7 (spec)

				If componentDoc Is Nothing Then
					Dim openDocErrors = CType (
						spec.Error,
						swFileLoadError_e
					)

					Dim openDocWarnings = CType (
						spec.Warning,
						swFileLoadWarning_e
					)

					Throw New Interfaces.Cad.OpeningDocumentFailedException (String.Format (
						"Failed to open component document, errors: {0}, warnings: {1}",
						openDocErrors,
						openDocWarnings
					))
				End If
			End If

			' Activating or opening the component moved focus to it, so the assembly is
			' re-activated by its title before the component is added to it.
			Context.SolidWorks.ActivateDoc3 (
				doc.GetTitle,
				True,
				CInt (swRebuildOnActivation_e.swDontRebuildActiveDoc),
				errors
			)

			Dim asmDoc = CType (
				doc,
				AssemblyDoc
			)

			' The component is added by the full path of the open document, at the origin, in its
			' current configuration.
			Dim component As Component2 = asmDoc.AddComponent5 (
				componentDoc.GetPathName,
				CInt (swAddComponentConfigOptions_e.swAddComponentConfigOptions_CurrentSelectedConfig),
				"",
				False,
				"",
				0,
				0,
				0
			)

			' Use Reference instead of filename, because multiple components with same
			' configuration cannot be distinguished by using filename.
			component.ComponentReference = Command.ComponentReference

			' The rebuild runs after the reference is set, so it covers the newly added component.
			doc.EditRebuild3
		End Sub
	End Class
End Namespace
