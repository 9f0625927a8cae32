Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports System.IO
Imports System.Runtime.Serialization

Namespace SolbeLia.SolidWorks.CadSession
	''' <summary>
	''' Command implementation for SetAppearanceCommand.
	''' </summary>
	Public Class SetAppearanceCommandImplementation


		Inherits ModelingCommandImplementation(Of SetAppearanceCommand)

		Friend Sub New(ByVal info As SetAppearanceCommand, ByVal context As DocumentContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Performs the command on the active document.
		''' </summary>
		''' <exception cref="ArgumentException">Material path parameter not specified</exception>
		''' <exception cref="FileNotFoundException">Material path {path} not found.</exception>
		''' <exception cref="NoActiveDocumentException">No active document in SOLIDWORKS session.</exception>
		''' <exception cref="SelectionFailedException">Selection failed by ID: {selectionName}</exception>
		''' <exception cref="SelectionIsSuppressedException">{selectionName} is either suppressed or lightweight.</exception>
		''' <exception cref="SettingAppearanceFailedException">Failed to set appearance.</exception>
		Public Overrides Sub Execute(
			ByVal token As System.Threading.CancellationToken)

			' The material file is checked before the active document, so a missing file fails
			' even with no document open.
			If String.IsNullOrWhiteSpace(Command.MaterialPath) Then
				Throw New ArgumentException("Material path not specified for appearance command.", "MaterialPath")
			ElseIf Not (File.Exists(Command.MaterialPath)) Then
				Throw New FileNotFoundException(
					$"Material path '{Command.MaterialPath}' not found.")
			End If

			Dim model As ModelDoc2 = Me.GetActiveModel()

			If model Is Nothing Then
				Throw New NoActiveDocumentException()
			End If

			Dim selectionName As String = Command.ObjectName
			' An empty name, or the document's own file name with extension (e.g. "Asm.SLDASM"),
			' applies the appearance to the whole document.
			If String.IsNullOrEmpty(Command.ObjectName) Or Command.ObjectName = System.IO.Path.GetFileName(model.GetPathName) Then
				' Whole-document mode selects nothing, so selection-only mode has nothing to do.
				If Command.DoSelectionOnly Then Exit Sub

				SetAppearance(model, model)
			Else
				If InStr(selectionName, "@") = 0 Then
					Dim ModelName As String = System.IO.Path.GetFileNameWithoutExtension(model.GetTitle)
					selectionName = selectionName & "@" & ModelName
				End If

				SelectById(model, selectionName, "COMPONENT")
				' Exits with the component still selected, because ClearSelection below is
				' skipped.
				If Command.DoSelectionOnly Then Exit Sub

				Dim component As Component2 = model.SelectionManager.GetSelectedObjectsComponent(1)

				If component Is Nothing Then
					Throw New SelectionFailedException("Selecting component by id failed: " & Command.EffectiveSelectionName, Command.EffectiveSelectionName)
				ElseIf component.GetModelDoc() Is Nothing Then
					Throw New SelectionIsSuppressedException("Selected component is either suppressed or lightweight.", Command.EffectiveSelectionName)
				End If

				SetAppearance(model, component)
			End If

			model.ClearSelection()
		End Sub

		''' <summary>
		''' Set appearance to specified document.
		''' </summary>
		''' <param name="doc">document where selection and appearance will be applied</param>
		''' <param name="targetEntity">target entity</param>
		''' <exception cref="SettingAppearanceFailedException">Failed to set appearance.</exception>
		Private Sub SetAppearance(ByVal doc As ModelDoc2, ByVal targetEntity As Object)
			' Cfg is passed as Nothing; the two return codes are received but not inspected.
			Dim Cfg As Object = Nothing
			Dim retCode1 As Integer, retCode2 As Integer
			Dim swRenderMatiral As RenderMaterial = doc.Extension.CreateRenderMaterial(Command.MaterialPath)
			swRenderMatiral.AddEntity(targetEntity)
			' Failure is judged only from the Boolean result.
			If Not doc.Extension.AddDisplayStateSpecificRenderMaterial(swRenderMatiral, 1, Cfg, retCode1, retCode2) Then
				Throw New SettingAppearanceFailedException("Failed to set appearance.", Command.SelectionName, Command.MaterialPath)
			End If
		End Sub

	End Class

	''' <summary>
	''' Exception raised when setting appearance failed.
	''' </summary>
	<Serializable>
	Public Class SettingAppearanceFailedException

		Inherits SelectionException

		Private _materialPath As String

		Public Sub New(ByVal message As String, ByVal selectionName As String, ByVal materialPath As String)
			MyBase.New(message, selectionName)
			_materialPath = materialPath
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
			' Deserialization key must match the one written in GetObjectData.
			_materialPath = info.GetString("MaterialPath")
		End Sub

		''' <summary>
		''' The path or file name of the material file.
		''' </summary>
		Public ReadOnly Property MaterialPath As String
			Get
				Return _materialPath
			End Get
		End Property

		Public Overrides Sub GetObjectData(
		   ByVal info As SerializationInfo, ByVal context As StreamingContext)

			MyBase.GetObjectData(info, context)
			info.AddValue("MaterialPath", _materialPath)
		End Sub

	End Class
End Namespace
