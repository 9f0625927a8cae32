' Mates two components of the active assembly with an aligned coordinate-system mate. Each
' component is first looked up among the assembly's direct children by ComponentReference. If that
' fails, it is selected by a name qualified with the assembly title. Then one named coordinate
' system on each component is selected, the second appended to the first, and AddMate3 mates the
' two selections. A failed mate raises an exception that carries the mate error code, which
' survives serialization.
Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst


Namespace SolbeLia.SolidWorks.CadSession
	Public Class MateComponentsCommandImplementation
		Inherits ModelingCommandImplementation(Of MateComponentsCommand)

		Friend Sub New (info as MateComponentsCommand, context as DocumentContext)
			MyBase.New (info, context)
		End Sub

		''' <summary>
		''' Only the direct children of the root component in the active configuration are searched.
		''' The first child whose ComponentReference equals ref is returned, or Nothing when none
		''' matches.
		''' </summary>
		Friend Shared Function GetComponentByRef (doc As ModelDoc2, ref As String) _
				As Component2
			Dim root = doc.ConfigurationManager.ActiveConfiguration.GetRootComponent3 (True)

			Dim children As New ArrayList (CType (root.GetChildren, Array))
			For Each child In children
				Dim childComp = TryCast (child, Component2)
				If childComp.ComponentReference = ref Then Return childComp
			Next

			Return Nothing
		End Function

		Public Overrides Sub Execute (token As Threading.CancellationToken)
			Dim doc = MyBase.GetActiveModel
			If doc Is Nothing Then Throw New NoActiveDocumentException

			If doc.GetType <> CInt (swDocumentTypes_e.swDocASSEMBLY) Then
				Throw New InvalidDocumentTypeException (
					"Failed to mate components: active document is not assembly document."
				)
			End If

			Dim selMgr = CType (
				doc.SelectionManager,
				SelectionMgr
			)

			Dim reference1 = Command.ComponentReference1
			Dim component1 As Component2 = Nothing
			Dim component2 As Component2 = Nothing

			' A reference with no "@" is tried as a ComponentReference first. If that fails it is
			' qualified with the assembly title, so "Bracket-1" in "Frame.SLDASM" becomes
			' "Bracket-1@Frame". A reference that already holds "@" goes straight to selection.
			If InStr (reference1, "@") = 0 Then
				component1 = GetComponentByRef (doc, Command.ComponentReference1)
				If component1 Is Nothing Then
					reference1 = String.Concat (reference1, "@", Path.GetFileNameWithoutExtension (doc.GetTitle))
				End If
			End If

			If component1 Is Nothing Then
				SelectById (doc, reference1, "COMPONENT")

				' Only a selection at index 1 of component type is accepted. The selection is
				' cleared either way, so it does not stay in place for the entity selection that
				' follows.
				If selMgr.GetSelectedObjectType2 (1) = CInt (swSelectType_e.swSelCOMPONENTS) Then
					component1 = CType (selMgr.GetSelectedObjectsComponent (1), Component2)
				End If

				doc.ClearSelection2 (True)
			End If

			If component1 Is Nothing Then Throw New SelectionFailedException (
				"Failed to select component 1 for mating.",
				reference1
			)

			Dim reference2 = Command.ComponentReference2

			' Component 2 is resolved with the same steps as component 1.
			If InStr (reference2, "@") = 0 Then
				component2 = GetComponentByRef (doc, reference2)

				If component2 Is Nothing Then
					reference2 = String.Concat (reference2, "@", Path.GetFileNameWithoutExtension (doc.GetTitle))
				End If
			End If

			If component2 Is Nothing Then
				SelectById (doc, reference2, "COMPONENT")

				If selMgr.GetSelectedObjectType2 (1) = CInt (swSelectType_e.swSelCOMPONENTS) Then
					component2 = CType (selMgr.GetSelectedObjectsComponent (1), Component2)
				End If

				doc.ClearSelection2 (True)
			End If

			If component2 Is Nothing Then Throw New SelectionFailedException (
				"Failed to select component 2 for mating.",
				reference2
			)

			' Entity names take the form entity@component@assembly, for example
			' "CS1@Bracket-1@Frame", using the component's Name2.
			Dim entityName1 = String.Join ("@", Command.EntityName1, component1.Name2, Path.GetFileNameWithoutExtension (doc.GetTitle))
			Dim entityName2 = String.Join ("@", Command.EntityName2, component2.Name2, Path.GetFileNameWithoutExtension (doc.GetTitle))

			doc.ClearSelection2 (True)
			If Not doc.Extension.SelectByID2 (
					entityName1,
					"COORDSYS",
					0, 0, 0,
					False,
					0,
					Nothing,
					swSelectOption_e.swSelectOptionDefault
					) Then

				Throw New SelectionFailedException (
					"Failed to select entity 1 for mating.",
					entityName1
				)
			End If
			' Append is True here, so both coordinate systems stay selected for AddMate3, which
			' mates the current selection.
			If Not doc.Extension.SelectByID2 (
					entityName2,
					"COORDSYS",
					0, 0, 0,
					True,
					0,
					Nothing,
					swSelectOption_e.swSelectOptionDefault
					) Then

				Throw New SelectionFailedException (
					"Failed to select entity 2 for mating.",
					entityName2
				)
			End If

			Dim errors As Integer
			Dim result = CType (doc, AssemblyDoc).AddMate3 (
				swMateType_e.swMateCOORDINATE,
				CInt (swMateAlign_e.swMateAlignALIGNED),
				False,
				0,
				0,
				0,
				0,
				0,
				0,
				0,
				0,
				False,
				errors
			)

			' The selection is cleared on failure as well as on success, so no selection remains
			' in the assembly.
			If result Is Nothing Then
				doc.ClearSelection2 (True)
				Throw New MatingComponentsFailedException (
					"Failed to mate components, error: " & CType (errors, swAddMateError_e).ToString,
					errors
				)
			End If

			doc.ClearSelection2 (True)
		End Sub
	End Class

	''' <summary>
	''' Carries the mate error code from AddMate3 alongside the message.
	''' </summary>
	<Serializable ()>
	Public Class MatingComponentsFailedException
		Inherits ModelingException

		Private _errorCode As Integer

		Public Sub New (message As String, errorCode As Integer)
			MyBase.New (message)
			_errorCode = errorCode
		End Sub

		''' <summary>
		''' Deserialization reads the code back under the same "ErrorCode" key that GetObjectData
		''' writes.
		''' </summary>
		Protected Sub New (info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New (info, context)
			_errorCode = info.GetInt32 ("ErrorCode")
		End Sub

		Public ReadOnly Property ErrorCode As Integer
			Get
				Return _errorCode
			End Get
		End Property	

		''' <summary>
		''' The base data is written first, then the error code is added.
		''' </summary>
		Public Overrides Sub GetObjectData (info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.GetObjectData (info, context)
			info.AddValue ("ErrorCode", _errorCode)
		End Sub
	End Class
End Namespace
