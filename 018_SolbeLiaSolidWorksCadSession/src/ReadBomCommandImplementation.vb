' Reads the text of a named bill-of-materials feature in the active assembly into the command as
' rows of cell strings. The rows of all of the feature's table annotations are concatenated in
' order. A missing feature, a feature of another type or a document that is not an assembly leaves
' the result empty rather than failing.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksAlias = SolidWorks.Interop.sldworks


Namespace SolbeLia.SolidWorks.CadSession
	Public Class ReadBomCommandImplementation
		Inherits DocumentCommandImplementation

		Friend Sub New (command as ReadBomCommand, context as DocumentContext)
			MyBase.New (command, context)
		End Sub

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim cmd = CType (Command, ReadBomCommand)
			Dim bomName As String = cmd.BomName

			' The target range name must be set even though reading the table does not use it.
			If String.IsNullOrEmpty (cmd.TargetRangeName) Then
				Throw New InvalidOperationException (
					"Target range name is not specified."
				)
			End If

			Dim doc = TryCast (Context.SolidWorks.ActiveDoc, ModelDoc2)
			If doc Is Nothing Then Throw New NoActiveDocumentException
			Dim docExt As ModelDocExtension = doc.Extension

			Dim bom As New List (Of String ())

			' Only assemblies are read. Any other type, including imported parts, falls through
			' with an empty list.
			Select Case doc.GetType
				Case CInt (swDocumentTypes_e.swDocASSEMBLY)
					Dim f = CType (doc, AssemblyDoc).FeatureByName (bomName)
					If f Is Nothing Then GoTo exit_sub

					Dim feature = TryCast (f, SolidWorksAlias.Feature)
					Dim specFeat = feature.GetSpecificFeature2
					If specFeat Is Nothing Then GoTo exit_sub

					' A feature with the given name that is not a BOM feature is treated like a
					' missing one.
					If Not feature.GetTypeName2 = "BomFeat" Then GoTo exit_sub

					Dim bf = CType (specFeat, BomFeature)
					Dim count = bf.GetTableAnnotationCount
					If count <= 0 Then GoTo exit_sub

					Dim annots = bf.GetTableAnnotations
					' Tables are flattened into one list, so two tables of 3 and 4 rows give 7
					' rows. Each row's array has that table's column count.
					For i = 0 To count - 1
						Dim a = CType (annots.GetValue (i), SolidWorksAlias.TableAnnotation)
						For row = 0 To a.RowCount - 1
							Dim line As New List (Of String)
							For col = 0 To a.ColumnCount - 1
								Dim s = a.Text2 (row, col, True)
								line.Add (s)
							Next

							bom.Add (line.ToArray)
						Next
					Next

					Exit Select
				Case CInt (swDocumentTypes_e.swDocIMPORTED_PART)
			End Select

		' Every path reaches this label, so cmd.Bom is always assigned, possibly an empty list.
		exit_sub:
			cmd.Bom = bom
		End Sub
	End Class
End Namespace
