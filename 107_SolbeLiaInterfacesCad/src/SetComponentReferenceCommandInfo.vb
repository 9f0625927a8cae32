' Describes a serializable command that sets a selected component's reference to a new string, and
' carries attributes for component selection and its command type. The constructor or the
' ComponentReference property stores the string, and Value and ToString read that same field.
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Cad.Command
Imports System.ComponentModel

<DataContract()> _
<SelectionType(SelectionType.Component)> _
<CommandType(CommandType.SetComponentReference)> _
Public Class SetComponentReferenceCommandInfo
	Inherits SelectionCommandInfo

	''' <summary>
	''' Leaves the reference Nothing until ComponentReference is set.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Constructor that specifies the selection and new reference
	''' </summary>
	''' 
	Public Sub New(selectionName As String, newReference As String)
		MyBase.New(selectionName)
		_componentReference = newReference
	End Sub

	Private _componentReference As String

	''' <summary>
	''' Sets or replaces the component reference
	''' </summary>
	''' 
	<DataMember()> _
 <Category("Behavior")> _
 <Description("New value of component reference.")> _
 <DisplayName("Component reference")> _
	Public Property ComponentReference() As String
		Get
			Return _componentReference
		End Get
		Set(value As String)
			_componentReference = value
		End Set
	End Property

	''' <summary>
	''' Exposes the new reference through the base type's Value.
	''' </summary>
	Public Overrides ReadOnly Property Value As Object
		Get
			Return _componentReference
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: Set Component Reference of {1} to {2}", Index, SelectionName, ComponentReference)
	End Function

	Public Overrides ReadOnly Property EffectiveSelectionName As String
		Get
			' A name containing "@" goes through ComponentSelectionName; any other name is used
			' unchanged.
			If SelectionName.Contains("@") Then
				Return ComponentSelectionName(SelectionName)
			Else
				Return SelectionName
			End If
		End Get
	End Property

End Class
