' Resolves lightweight components in the active assembly, either straight away or after checking
' that a named component can be selected. Execute decides by ObjectName: an empty value, or one
' equal to the active document's file name, resolves at once, while any other value is first
' selected as a component. Every path ends in the private ResolveAllLightweight helper, and a
' failure there is rethrown with a message naming the path taken.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Resolve lightweight components
	''' </summary>
	Public Class ResolveAllLightweightCommandImplementation

		Inherits ModelingCommandImplementation(Of ResolveLightweightComponentsCommand)

		Friend Sub New(ByVal info As ResolveLightweightComponentsCommand, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		Public Overrides Sub Execute(ByVal token As System.Threading.CancellationToken)

			Dim doc As ModelDoc2 = Me.GetActiveModel()
			Dim selectionName As String = Command.EffectiveSelectionName

			If doc Is Nothing Then
				Throw New NoActiveDocumentException()
			End If

			' The same qualification as the other commands: "Bolt-1" in assembly "Frame" becomes
			' "Bolt-1@Frame".
			If InStr(selectionName, "@") = 0 Then
				selectionName = selectionName & "@" & System.IO.Path.GetFileNameWithoutExtension(doc.GetTitle)
			End If

			If String.IsNullOrEmpty(Command.ObjectName) Then
				Try
					ResolveAllLightweight(CType(doc, AssemblyDoc))
				Catch ex As ResolveAllLightweightFailedException
					Throw New ResolveAllLightweightFailedException("Resolving for all lightweight components failed for active document", Command.EffectiveSelectionName)
				End Try
			ElseIf Command.ObjectName = System.IO.Path.GetFileName(doc.GetPathName) Then
				Try
					ResolveAllLightweight(CType(doc, AssemblyDoc))
				Catch ex As ResolveAllLightweightFailedException
					Throw New ResolveAllLightweightFailedException("Resolving for all lightweight components failed for active document", Command.EffectiveSelectionName)
				End Try
			Else
				Dim swSelectionMgr As SelectionMgr = doc.SelectionManager

				SelectById(doc, selectionName, "COMPONENT")
				' If the selected item is not a component, the command ends without resolving or
				' throwing.
				If swSelectionMgr.GetSelectedObjectType2(1) = swSelectType_e.swSelCOMPONENTS Then
					Dim component As Component2
					component = CType(swSelectionMgr.GetSelectedObjectsComponent(1), Component2)

					If component Is Nothing Then
						Throw New SelectionFailedException("Selection of component failed." & selectionName, Command.EffectiveSelectionName)
					End If
					Try
						' Selecting the component only decides whether this call runs; the resolve
						' itself acts on the whole active assembly.
						ResolveAllLightweight(CType(doc, AssemblyDoc))
					Catch ex As ResolveAllLightweightFailedException
						Throw New ResolveAllLightweightFailedException("Resolving for all lightweight components failed for selected component", Command.EffectiveSelectionName)
					End Try

					doc.ClearSelection()
				End If
			End If
		End Sub

		''' <summary>
		''' A Nothing argument is ignored. A False result becomes the exception that Execute catches
		''' and rewraps.
		''' </summary>
		Private Sub ResolveAllLightweight(ByVal obj As AssemblyDoc)
			If obj IsNot Nothing Then
				If Not obj.ResolveAllLightweight() Then
					Throw New ResolveAllLightweightFailedException("Resolving for all lightweight components failed", Command.EffectiveSelectionName)
				End If
			End If
		End Sub

		''' <summary>
		''' Exception raised when resolving lightweight components failed.
		''' </summary>
		<Serializable>
		Public Class ResolveAllLightweightFailedException

			Inherits SelectionException

			Public Sub New(ByVal message As String, ByVal selectionName As String)
				MyBase.New(message, selectionName)
			End Sub

			Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
				MyBase.New(info, context)
			End Sub

			''' <summary>
			''' Adds no fields of its own, so the serialized data is exactly the base class's.
			''' </summary>
			Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
				MyBase.GetObjectData(info, context)
			End Sub

		End Class
	End Class
End Namespace
