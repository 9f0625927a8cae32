' Deletes one named item from the active SOLIDWORKS document: the generic base class works out
' what the name refers to, and each subclass supplies the actual delete call. Execute qualifies
' the name and tries selection types in a fixed order until one matches. It then calls the
' overridable OnExecute, which acts on whatever the selection manager currently holds. The
' component subclass deletes assembly selections, and the feature subclass passes option flags
' built from the command. When DoSelectionOnly is set, the item is left selected and nothing is
' deleted or cleared.
Imports SolbeLia.Interfaces.Cad

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Base command implementation for delete commands.
	''' </summary>
	Public Class DeleteCommand(Of T As Global.SolbeLia.Interfaces.Cad.DeleteCommand)

		Inherits ModelingCommandImplementation(Of T)

		''' <summary>
		''' Protected, so only derived command classes construct it; info becomes the Command that
		''' Execute reads.
		''' </summary>
		Protected Sub New(ByVal info As T, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Performs the command on the active document.
		''' </summary>
		''' <exception cref="NoActiveDocumentException">No active document in SOLIDWORKS session.</exception>
		''' <exception cref="SelectionFailedException">Selection failed: {selectionName}</exception>
		''' <exception cref="DeleteComponentFailedException">Deletion failed for {selectionName}.</exception>
		Public Overloads Overrides Sub Execute(ByVal token As System.Threading.CancellationToken)
			Dim doc As ModelDoc2 = Me.GetActiveModel()

			If doc Is Nothing Then
				Throw New NoActiveDocumentException()
			End If

			' A name without an instance qualifier gets the document title, minus its extension,
			' appended: "Boss-Extrude1" in "Part1.SLDPRT" becomes "Boss-Extrude1@Part1". A name
			' that already contains "@" is used as is.
			Dim selectionName As String = Command.EffectiveSelectionName
			If InStr(selectionName, "@") = 0 Then
				selectionName = selectionName & "@" & System.IO.Path.GetFileNameWithoutExtension(doc.GetTitle)
			End If

			Dim swSelectionMgr As SelectionMgr = doc.SelectionManager
			Dim feature As SolidWorksAlias.Feature = Nothing
			Dim bomFeature As BomFeature = Nothing

			' Component, sheet and drawing-view selection are tried in that order. Each branch
			' needs both a successful SelectById and a matching type for selected item 1. Because
			' And does not short-circuit, the type check runs even when SelectById returns False.
			If SelectById(doc, selectionName, "COMPONENT") And swSelectionMgr.GetSelectedObjectType2(1) = swSelectType_e.swSelCOMPONENTS Then
				If Not Command.DoSelectionOnly Then
					If Not OnExecute(doc) Then
						Throw New DeleteComponentFailedException("Deletion of component failed.", selectionName)
					End If

					doc.ClearSelection()
				End If
			ElseIf SelectById(doc, Command.EffectiveSelectionName, "SHEET") And swSelectionMgr.GetSelectedObjectType2(1) = swSelectType_e.swSelSHEETS Then
				If Not Command.DoSelectionOnly Then
					If Not OnExecute(doc) Then
						Throw New DeleteComponentFailedException("Deletion of component failed.", selectionName)
					End If

					doc.ClearSelection()
				End If
			ElseIf SelectById(doc, selectionName, "DRAWINGVIEW") And swSelectionMgr.GetSelectedObjectType3(1, 0) = swSelectType_e.swSelDRAWINGVIEWS Then
				If Not Command.DoSelectionOnly Then
					If Not OnExecute(doc) Then
						Throw New DeleteComponentFailedException("Deletion of component failed.", selectionName)
					End If

					doc.ClearSelection()
				End If
			Else
				' A name that is not a component, sheet or view must pass IsPotentialFeatureName
				' before any feature type is tried; otherwise the command fails without selecting
				' anything.
				If Not IsPotentialFeatureName(selectionName) Then
					Throw New SelectionFailedException("Invalid selection name.", Command.EffectiveSelectionName)
				End If

				' Each attempt selects by one type and reads the type of selected item 1 under any
				' mark. The first match among BOM feature, body feature, component pattern, plane,
				' axis, coordinate system, feature folder, mate and sketch ends the chain, and no
				' match throws.
				SelectById(doc, selectionName, "BOMFEATURE")
				If swSelectionMgr.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelBOMFEATURES Then
					SelectById(doc, selectionName, "BODYFEATURE")
					If swSelectionMgr.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelBODYFEATURES Then
						SelectById(doc, selectionName, "COMPPATTERN")
						If swSelectionMgr.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelCOMPPATTERN Then
							SelectById(doc, selectionName, "PLANE")
							If swSelectionMgr.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelDATUMPLANES Then
								SelectById(doc, selectionName, "AXIS")
								If swSelectionMgr.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelDATUMAXES Then
									SelectById(doc, selectionName, "COORDSYS")
									If swSelectionMgr.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelCOORDSYS Then
										SelectById(doc, selectionName, "FTRFOLDER")
										If swSelectionMgr.GetSelectedObjectType3(1, -1) = swSelectType_e.swSelFTRFOLDER Then
											feature = swSelectionMgr.GetSelectedObject6(1, 0)
											feature = feature.GetNextFeature()
										Else
											SelectById(doc, selectionName, "MATE")
											If swSelectionMgr.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelMATES Then
												SelectById(doc, selectionName, "SKETCH")
												If swSelectionMgr.GetSelectedObjectType3(1, -1) <> swSelectType_e.swSelSKETCHES Then
													Throw New SelectionFailedException("Failed to determine selection type.", Command.EffectiveSelectionName)
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					End If
				End If

				' Once a type is found, a BOM feature is kept as BomFeature and every other kind
				' as Feature. The deletion path below needs one of the two to be non-null.
				If swSelectionMgr.GetSelectedObjectType3(1, -1) = swSelectType_e.swSelBOMFEATURES Then
					bomFeature = swSelectionMgr.GetSelectedObject6(1, 0)
				Else
					feature = swSelectionMgr.GetSelectedObject6(1, 0)
				End If

				If Not Command.DoSelectionOnly Then
					If feature Is Nothing And bomFeature Is Nothing Then
						Throw New SelectionFailedException("Selection failed.", Command.EffectiveSelectionName)
					End If

					If Not (OnExecute(doc)) Then
						Throw New DeleteComponentFailedException("Deletion of feature failed.", selectionName)
					End If
					doc.ClearSelection()
				End If
			End If
		End Sub

		<CLSCompliant(False)>
		Protected Overridable Function OnExecute(ByVal model As ModelDoc2) As Boolean
			' The base version reports failure, so a subclass that does not override this makes
			' every Execute that is not selection-only throw DeleteComponentFailedException.
			Return False
		End Function

	End Class

	Public Class DeleteComponentCommandImplementation

		Inherits DeleteCommand(Of DeleteComponentCommand)

		Friend Sub New(ByVal info As DeleteComponentCommand, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Runs the command by deleting the active component.
		''' </summary>
		<CLSCompliant(False)>
		Protected Overrides Function OnExecute(ByVal model As ModelDoc2) As Boolean
			' Component deletion needs an assembly; parts and drawings throw before any delete
			' call is made.
			If model.GetType() <> swDocumentTypes_e.swDocASSEMBLY Then
				Throw New InvalidDocumentTypeException("Active document is not an assembly.")
			End If

			Dim swAssembly As AssemblyDoc = CType(model, AssemblyDoc)
			Return swAssembly.DeleteSelections(0)
		End Function

	End Class

	Public Class DeleteFeatureCommandImplementation

		Inherits DeleteCommand(Of DeleteFeatureCommand)

		Friend Sub New(ByVal info As DeleteFeatureCommand, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		<CLSCompliant(False)>
		Protected Overrides Function OnExecute(ByVal model As ModelDoc2) As Boolean
			' Flags are OR-ed onto zero. With Absorbed and Children set and Advanced clear, the
			' call receives swDelete_Absorbed Or swDelete_Children; with none set it receives 0.
			Dim options As Integer = 0

			If Command.Absorbed Then
				options = options Or swDeleteSelectionOptions_e.swDelete_Absorbed
			End If

			If Command.Advanced Then
				options = options Or swDeleteSelectionOptions_e.swDelete_Advanced
			End If

			If Command.Children Then
				options = options Or swDeleteSelectionOptions_e.swDelete_Children
			End If

			Return model.Extension.DeleteSelection2(options)
		End Function

	End Class
End Namespace
