Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Command implementation for switching all component in an assembly 
	''' </summary>
	Public Class ReplaceAllComponentsCommandImplementation


		Inherits ModelingCommandImplementation(Of ReplaceAllComponentsCommand)

		Friend Sub New(ByVal info As ReplaceAllComponentsCommand, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' File path to the replacement component file. It combines the command package path
		''' with the ComponentFileName property of the command if it contains a relative path.
		''' </summary>
		Public ReadOnly Property EffectiveFileName As String
			Get
				Dim componentPath As String
				Dim filenames As New List(Of String)
				Dim commandFileName As String = Command.EffectiveComponentFileName

				If System.IO.Path.IsPathRooted(commandFileName) Then
					componentPath = commandFileName
				Else
					filenames.Add(Command.SourceInfo.RootDirectoryName)
					filenames.Add(Command.EffectiveComponentFileName)
					componentPath = DocumentPrefixCommand.ToAbsolutePath(String.Join(System.IO.Path.DirectorySeparatorChar, filenames))
				End If

				Return componentPath
			End Get
		End Property

		''' <summary>
		''' Selects the first component of the active assembly that comes from the file the command names
		''' and replaces all its instances with the new component file.
		''' </summary>
		Public Overrides Sub Execute(token As System.Threading.CancellationToken)
			Dim activeDocument As ModelDoc2 = GetActiveModel()
			If activeDocument Is Nothing Then
				Throw New NoActiveDocumentException()
			End If
			If activeDocument.GetType <> CInt(Global.SolidWorks.Interop.swconst.swDocumentTypes_e.swDocASSEMBLY) Then
				Throw New InvalidDocumentTypeException("Failed to replace components: active document is not assembly document.")
			End If

			Dim assembly As AssemblyDoc = CType(activeDocument, AssemblyDoc)
			Dim commandObjectName As String = Command.ObjectName
			Dim component As Component2 = Nothing
			activeDocument.ClearSelection2(True)
			PerformSelection(activeDocument, commandObjectName, component, assembly.GetComponents(False))
			If component Is Nothing Then
				Throw New SelectionFailedException("Failed to replace components: no component of " & commandObjectName, commandObjectName)
			End If
			If Command.DoSelectionOnly Then Return

			Dim componentFileName As String = EffectiveFileName
			If Not assembly.ReplaceComponents(componentFileName, String.Empty, Command.ReplaceAllInstances, Command.ReAttachMates) Then
				Throw New ReplacingAllComponentsFailedException("Failed to replace all components " & commandObjectName & " with " & componentFileName, commandObjectName, componentFileName)
			End If
		End Sub

		''' <summary>
		''' Selects the first component whose name starts with the file name of
		''' commandObjectName.
		''' </summary>
		Private Sub PerformSelection(ByRef activeDocument As ModelDoc2,
									ByRef commandObjectName As String,
									ByRef component As Component2, ByRef components As Object)

			' The loop variable is the ByRef parameter, so the caller sees the matched component
			' after Exit For.
			For Each component In components
				Dim componentName As String = component.Name2

				' Prefix match on the name without extension: "Bolt.sldprt" matches "Bolt-1" but
				' also "Bolts-3"; the first in enumeration order wins.
				If componentName.StartsWith(System.IO.Path.GetFileNameWithoutExtension(commandObjectName)) Then

					Dim selectionName As String = componentName
					SelectById(activeDocument, selectionName, "COMPONENT")

					Exit For
				End If
			Next
		End Sub

	End Class
End Namespace
