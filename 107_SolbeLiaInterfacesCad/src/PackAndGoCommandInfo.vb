Imports SolbeLia.Interfaces.Cad.Command
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' <summary>
''' Represents the data and feedback overrides for the Pack and Go command
''' </summary>
''' 
<SelectionType(SelectionType.Document)> _
<CommandType(CommandType.PackAndGo)> _
<DataContract()> _
Public Class PackAndGoCommandInfo
	Inherits ModelingCommandInfo

	''' <summary>
	''' If true, the <see cref="Prefix" /> property is added to each filename in the
	''' copied set of components
	''' </summary>
	''' 
	<CommandArgument(True)> _
	<DataMember()> _
	Public Property Prefix As String

	''' <summary>
	''' If true, the <see cref="Suffix" /> property is added to each filename in the
	''' copied set of components
	''' </summary>
	<DataMember()> _
	<CommandArgument(True)> _
	Public Property Suffix As String

	''' <summary>
	''' Set true to force to a single folder
	''' </summary>
	''' 
	<CommandArgument(True)> _
	<DefaultValue(True)> _
	<DataMember()> _
	Public Property FlattenToSingleFolder As Boolean

	''' <summary>
	''' Set true to include drawings
	''' </summary>
	''' 
	<CommandArgument(True)> _
	<DefaultValue(True)> _
	<DataMember()> _
	Public Property IncludeDrawings As Boolean

	''' <summary>
	''' Set true to include simulation results
	''' </summary>
	''' 
	<DataMember()> _
	<CommandArgument(True)> _
	Public Property IncludeSimulationResults As Boolean

	''' <summary>
	''' Set true to include all components
	''' </summary>
	''' 
	<CommandArgument(True)> _
	<DefaultValue(True)> _
	<DataMember()> _
	Public Property IncludeSuppressed As Boolean

	''' <summary>
	''' Set true to include all components
	''' </summary>
	''' 
	<DataMember()> _
	<CommandArgument(True)> _
	Public Property IncludeToolBoxComponents As Boolean

	''' <summary>
	''' Specify the new root path of the copied set of files
	''' </summary>
	''' 
	<DataMember()> _
	<CommandArgument(True)> _
	Public Property TargetPath As String

	''' <summary>
	''' If true, saves the new top level file using the name specified in <see cref="TargetPath" />.
	'''
	''' If false, saves the new top level file with the same name as the top level file in the path.
	''' </summary>
	''' 
	<DataMember()> _
	<CommandArgument(True)> _
	<DefaultValue(True)> _
	Public Property OverrideSaveToName As Boolean

	''' <summary>
	''' Specify a file path to exclude from the pack-and-go copy.
	''' This property is not defined in the Pack-and-Go dialog as seen in the SOLIDWORKs product,
	''' but it is a property in the API.
	''' </summary>
	''' 
	<DataMember()> _
  <CommandArgument(True)> _
	Public Property ExcludePath As String


	''' <summary>
	''' Specify file paths to exclude from the pack-and-go copy.
	''' This property is not defined in the Pack-and-Go dialog as seen in the SOLIDWORKs product,
	''' but it is a property in the API.
	''' </summary>
	''' 
	<DataMember()> _
	<CommandArgument(True)> _
	Public Property ExcludePaths As IList(Of String)

	''' <summary>
	''' Set to the vault name where files will be packed
	''' </summary>
	''' 
	<DataMember()> _
	<CommandArgument(True)> _
	Public Property Vault As String

	Public Overrides ReadOnly Property ObjectName As String
		Get
			Return GetCommandArgumentString()
		End Get
	End Property


	Public Overrides ReadOnly Property Value As Object
		Get
			Return TargetPath
		End Get
	End Property
	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: PackAndGo", Index)
	End Function

End Class
