' Writes a script result into one parameter of each checked component in FlattenedComponents,
' using a ScriptInvoker that must be assigned before Initialize. Initialize puts the invoker into
' ForAllSelections mode. Terminate then calls InvokeScript once per qualifying component and
' stores the value at the invoker's ParameterPath. It skips drawings when OmitDrawings is set, and
' skips library components unless ExecuteScriptActionToLibraryComponents is set.
Imports System.ComponentModel

Imports SolbeLia.Interfaces
Imports SolbeLia.Scripting


<ComponentProcessor()> _
Public Class ScriptResultForAllCheckedComponentsProcessor
	Inherits ComponentProcessor

	''' <summary>
	''' Defaults to False, so library components are left unchanged unless this is switched on.
	''' </summary>
	Private _executeScriptActionToLibraryComponents As Boolean = False
	Private _flattened As ComponentCollection
	Private Invoker As ScriptInvoker
	Private _omitDrawings As Boolean

	Public Property ExecuteScriptActionToLibraryComponents As Boolean
		Get
			Return _executeScriptActionToLibraryComponents
		End Get
		Set(value As Boolean)
			_executeScriptActionToLibraryComponents = value
		End Set
	End Property

	Public Property FlattenedComponents As ComponentCollection
		Get
			Return _flattened
		End Get
		Set(value As ComponentCollection)
			_flattened = value
		End Set
	End Property

	Public Property ScriptInvoker As ScriptInvoker
		Get
			Return Invoker
		End Get
		Set(value As ScriptInvoker)
			Invoker = value
		End Set
	End Property

	Public Property OmitDrawings As Boolean
		Get
			Return (_omitDrawings)
		End Get
		Set(value As Boolean)
			_omitDrawings = value
		End Set
	End Property

	Public Sub New()
		MyBase.New(GetType(ScriptResultForAllCheckedComponentsProcessor))
		Me.Description = "New number for all checked components processor"
	End Sub

	Public Sub New(source As XElement)
		MyBase.New(source)
		Me.Description = "New number for all checked components processor"""
	End Sub

	Protected Overrides Sub Initialize()
		MyBase.Initialize()

		ScriptInvoker.Mode = ScriptInvocationMode.ForAllSelections

	End Sub

	Protected Overrides Sub Terminate()

		For Each c As Component In FlattenedComponents

			' And evaluates both sides, but a component is skipped only when OmitDrawings is True
			' and its type carries the Drawing flag. With OmitDrawings False, every type passes.
			If Not (OmitDrawings And ((c.Type And ComponentType.Drawing) = ComponentType.Drawing)) Then
				' only process checked material parts
				If CBool(c.Data.GetValue(ComponentProcessor.IsCheckedProperty)) Then

					If CBool(c.Data.GetValue(ComponentProcessor.IsLibraryComponentProperty)) Then
						If ExecuteScriptActionToLibraryComponents Then
							' The script is invoked anew for each component rather than once for
							' all of them.
							Dim result As ParameterValue = ScriptInvoker.InvokeScript()
							c.Parameter(ScriptInvoker.ParameterPath).Value = result
						End If

					Else
						Dim result As ParameterValue = ScriptInvoker.InvokeScript()
						c.Parameter(ScriptInvoker.ParameterPath).Value = result

					End If

				End If
			End If
		Next

		MyBase.Terminate
	End Sub


	Protected Overrides Function ShouldPostProcessComponent(component As Component) As Boolean
		Return False
	 End Function

	Protected Overrides Function ShouldPreProcessComponent(component As Component) As Boolean
		Return False
	End Function

End Class
