Imports SolbeLia.Interfaces.Cad.Command
Imports System.Runtime.Serialization

''' <summary>
''' Represents data for the Purge command
''' </summary>
''' <seealso cref="CommandModeling.Purge" />
''' <remarks>
''' Purging will operate on the root <see cref="ModelingCommandInfo.Filename">document</see> unless
''' the <see cref="ResolveRootComponent" /> property is true
'''
''' <para>
''' If the <see cref="ResolveRootComponent" /> property is true, then the root document will be the first component
''' in the Components collection of this object.
''' </para>
''' </remarks>
''' 
<DataContract()> _
<CommandType(CommandType.Purge)> _
<SelectionType(SelectionType.Document)> _
Public Class PurgeCommandInfo
	Inherits ModelingCommandInfo

	''' <summary>
	''' If true, purge will set the first component in the Components collection as the root component.
	''' If false, then the root component will be the <see cref="ModelingCommandInfo.FileName" /></summary>
	''' 
	<DataMember()> _
	<CommandArgument("Resolve")> _
	Public Property ResolveRootComponent As Boolean


	''' <summary>
	''' If true, purge command will include all components in the assembly specified by the
	''' <see cref="ModelingCommandInfo.FileName" /> property
	''' </summary>
	''' 
	<CommandArgument()> _
	<DataMember()> _
	Public Property IncludeComponents As Boolean

	''' <summary>
	''' If true, purge command wull prompt the user to confirm components
	''' </summary>
	''' 
	<CommandArgument()> _
	<DataMember()> _
	Public Property ConfirmComponents As Boolean

	Public Overrides ReadOnly Property ObjectName As String
		Get
			Return Nothing
		End Get
	End Property

	Public Overrides ReadOnly Property Value As Object
		Get
			Return GetCommandArgumentString()
		End Get
	End Property

	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: Purge", Index)
	End Function
End Class
