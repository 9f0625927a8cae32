Imports SolbeLia.Interfaces.Cad.Command
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' <summary>
''' Represents data needed perform the MateComponents command
''' </summary>
''' <seealso cref="SolbeLia.Interfaces.Cad.Command.CommandModeling.ComponentMate" />
''' <seealso cref="Service.ICommandService.Execute" />
''' 
<CommandType(CommandType.MateComponents)> _
<SelectionType(SelectionType.Document)> _
<DataContract()> _
Public Class MateComponentsCommandInfo
	Inherits ModelingCommandInfo

	Sub New()
	End Sub

	''' <summary>
	''' Creates a new instance of this command info object
	''' </summary>
	''' <param name="reference1">Name of the first component to be mated</param>
	''' <param name="entity1">Name of the coordinate system in the first component./></param>
	''' <param name="reference2">Name of the second component to be mated</param>
	''' <param name="entity2">Name of the coordinate system in the second component</param>
	''' 
	Sub New(reference1 As String, entity1 As String, reference2 As String, entity2 As String)
		_reference1 = reference1
		_entity1 = entity1
		_reference2 = reference2
		_entity2 = entity2
	End Sub


	Private _reference1 As String
	''' <summary>
	''' Gets or sets the name of the first component to be mated.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("Component reference 1")> _
 <Description("Component name or component reference of the first component to be mated.")> _
 <Category("Behavior")> _
	Public Property ComponentReference1() As String
		Get
			Return _reference1
		End Get
		Set(value As String)
			_reference1 = value
		End Set
	End Property

	Private _entity1 As String
	''' <summary>
	''' Gets or sets the name of the coordinate system in the first component.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("Coordinate system name 1")> _
 <Description("Name of the coordinate system in the first component.")> _
 <Category("Behavior")> _
	Public Property EntityName1() As String
		Get
			Return _entity1
		End Get
		Set(value As String)
			_entity1 = value
		End Set
	End Property

	Private _reference2 As String
	''' <summary>
	''' Gets or sets the name of the second component to be mated.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("Component reference 2")> _
 <Description("Component name or component reference of the second component to be mated.")> _
 <Category("Behavior")> _
	Public Property ComponentReference2() As String
		Get
			Return _reference2
		End Get
		Set(value As String)
			_reference2 = value
		End Set
	End Property

	Private _entity2 As String
	''' <summary>
	''' Gets or sets the name of the coordinate system in the second component.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("Coordinate system name 2")> _
 <Description("Name of the coordinate system in the second component.")> _
 <Category("Behavior")> _
	Public Property EntityName2() As String
		Get
			Return _entity2
		End Get
		Set(value As String)
			_entity2 = value
		End Set
	End Property

	Public Overrides ReadOnly Property ObjectName As String
		Get
			Return _entity1
		End Get
	End Property


	Public Overrides ReadOnly Property Value As Object
		Get
			Return _entity2
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: Mate component {1} to {2} using entiies {3} and {4}.", Index, _reference1, _reference2, _entity1, _entity2)
	End Function
End Class
