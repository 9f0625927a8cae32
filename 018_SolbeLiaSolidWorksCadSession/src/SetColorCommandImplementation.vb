' Sets the color and transparency of either the active document or one of its components, given as
' the command's 0–255 values. An empty object name, or one equal to the document's file name,
' targets the document. Any other name is qualified with the document title and selected as a
' component. With DoSelectionOnly, only the selection is made and no color changes.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Namespace SolbeLia.SolidWorks.CadSession
	Public Class SetColorCommandImplementation
		Inherits ModelingCommandImplementation(Of SetColorCommand)

		Friend Sub New (info as SetColorCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim doc = GetActiveModel
			If doc Is Nothing Then Throw New NoActiveDocumentException

			Dim objectName = Command.ObjectName
			' When only selection is asked for on the document itself, nothing is done at all.
			If String.IsNullOrEmpty (Command.ObjectName) _
					Or Command.ObjectName = IO.Path.GetFileName (doc.GetPathName) Then
				' Command to modify color of the document.

				If Not Command.DoSelectionOnly Then
					doc.ClearSelection
					SetMaterialPropertiesToDocument (doc)
				End If
			Else
				' A name without "@" is qualified with the title, so "Bolt-2" in "Frame.SLDASM"
				' becomes "Bolt-2@Frame".
				If InStr (objectName, "@") = 0 Then
					Dim docTitle = IO.Path.GetFileNameWithoutExtension (doc.GetTitle)
					objectName = String.Concat (objectName, "@", docTitle)
				End If

				SelectById (doc, objectName, "COMPONENT")

				If Not Command.DoSelectionOnly Then
					' The component is read from selection index 1, and the selection is cleared
					' before any check can throw.
					Dim component = CType (CType (doc.SelectionManager, SelectionMgr).GetSelectedObjectsComponent (1), Component2)
					doc.ClearSelection

					If component Is Nothing Then Throw New SelectionFailedException (
						"Selecting component by id failed: " & Command.EffectiveSelectionName,
						Command.EffectiveSelectionName)

					' A component with no model document is rejected, because its material values
					' are not changed.
					If component.GetModelDoc Is Nothing Then Throw New SelectionIsSuppressedException (
						"Selected component is either suppressed or lightweight.",
						Command.EffectiveSelectionName)

					SetMaterialPropertiesToComponent (component)
				End If
			End If
		End Sub

		''' <summary>
		''' The current material values for this configuration are read, their color entries are
		''' replaced, and they are written back. This keeps the other entries unchanged.
		''' </summary>
		Private Sub SetMaterialPropertiesToDocument (doc As ModelDoc2)
			Dim configOptions As swInConfigurationOpts_e = swInConfigurationOpts_e.swThisConfiguration
			Dim configNames As String () = Nothing
			Dim value = CType (doc.Extension.GetMaterialPropertyValues (CInt (configOptions), configNames), Double ())

			SetMaterialPropertyValues (value)

			doc.Extension.SetMaterialPropertyValues (value, CInt (configOptions), configNames)
		End Sub

		''' <summary>
		''' Only indices 0–2 (red, green, blue) and 7 (transparency) are changed. The array is
		''' modified in place and then written back by the caller.
		''' </summary>
		Private Sub SetMaterialPropertyValues (ByRef materialPropertiesValues As Double ())
			materialPropertiesValues (0) = GetColorValue (Command.Red)
			materialPropertiesValues (1) = GetColorValue (Command.Green)
			materialPropertiesValues (2) = GetColorValue (Command.Blue)
			materialPropertiesValues (7) = GetColorValue (Command.Transparency)
		End Sub

		Private Sub SetMaterialPropertiesToComponent (component As Component2)
			Dim configOptions As swInConfigurationOpts_e = swInConfigurationOpts_e.swThisConfiguration
			Dim configName As Object = Nothing
			Dim value = CType (component.GetMaterialPropertyValues2 (CInt (configOptions), configName), Double ())

			SetMaterialPropertyValues (value)

			component.SetMaterialPropertyValues2 (value, CInt (configOptions), configName)
		End Sub

		''' <summary>
		''' Values are clamped to 0–255 and then scaled to 0–1. For example, 128 gives about 0.502,
		''' 300 gives 1 and -5 gives 0.
		''' </summary>
		Private Function GetColorValue (i As Integer) As Double
			Dim value = i
			If value < 0 Then value = 0
			If value > 255 Then value = 255
			Return value / 255
		End Function
	End Class
End Namespace
