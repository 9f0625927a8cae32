Imports SolbeLia.Interfaces.Cad.Command
Imports System.Runtime.Serialization
Imports System.Reflection
Imports System.ComponentModel


''' <summary>
''' Represents data that can be used when performing the InsertComponent command
''' This command inserts a new component into the current assembly.
''' </summary>
''' 
<CommandType(CommandType.InsertComponent)> _
<SelectionType(SelectionType.AssemblyDocument)> _
<DataContract()> _
Public Class InsertComponentCommandInfo
	Inherits ModelingCommandInfo

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Sets the file name and optional component reference of the component to be inserted.
	''' </summary>
	''' <param name="componentFileName">Name of the file to be inserted</param>
	''' <param name="componentReference">Optional reference of the insrted component</param>
	Public Sub New(componentFileName As String, componentReference As String)
		_componentFileName = componentFileName
		_componentReference = componentReference
	End Sub

	Private _componentFileName As String
	''' <summary>
	''' Gets or sets the filename of the component to be inserted.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("File name")> _
 <Description("File name of the component to be inserted.")> _
 <Category("Behavior")> _
	Public Property ComponentFileName() As String
		Get
			Return _componentFileName
		End Get
		Set(value As String)
			_componentFileName = value
		End Set
	End Property

	Private _componentReference As String
	''' <summary>
	''' Gets or sets the reference for the added component.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("Component reference")> _
 <Description("Component reference to set to the inserted component.")> _
 <Category("Behavior")> _
	Public Property ComponentReference() As String
		Get
			Return _componentReference
		End Get
		Set(value As String)
			_componentReference = value
		End Set
	End Property


	Public Overrides ReadOnly Property ObjectName As String
		Get
			Return _componentFileName
		End Get
	End Property


	Public Overrides ReadOnly Property Value As Object
		Get
			Return _componentReference
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: Insert new component {1} into assembly", Index, ComponentFileName)
	End Function
End Class
