Imports SolbeLia.Interfaces.Cad.Command
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.ComponentModel

''' <summary>
''' Represents the data that can be used for the Replace command.  This command is similar to "Reference To Component" in the FeatureManager pane.
''' </summary>
''' 
<CommandType(CommandType.Replace)> _
<DataContract()> _
<SelectionType(SelectionType.Component)> _
Public Class ReplaceComponentCommandInfo
	Inherits SelectionCommandInfo

	Public Sub New()
	End Sub

	Public Sub New(selectionName As String, newComponentFileName As String)
		MyBase.New(selectionName)
		Me._newComponentFileName = newComponentFileName
	End Sub

	Private _newComponentFileName As String
	''' <summary>
	''' Gets or sets the path and file name of the file to be inserted.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("New component filename")> _
 <Description("Filename of component to be inserted.")> _
 <Category("Behavior")> _
	Public Property NewComponentFileName() As String
		Get
			Return _newComponentFileName
		End Get
		Set(value As String)
			_newComponentFileName = value
		End Set
	End Property


	Public Overrides ReadOnly Property Value As Object
		Get
			Return _newComponentFileName
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: Replace component {1} with {2}", Index, SelectionName, NewComponentFileName)
	End Function


	''' <summary>
	''' Gets the component selection name from the selection name
	''' </summary>
	''' 
	Public Overrides ReadOnly Property EffectiveSelectionName As String
		Get
			Return ComponentSelectionName(SelectionName)
		End Get
	End Property
End Class
