Imports SolbeLia.Interfaces.Cad.Command
Imports System.Runtime.Serialization
Imports System.ComponentModel

<SelectionType(SelectionType.Document)> _
<CommandType(CommandType.UploadDirectory)> _
<DataContract()> _
Public Class UploadDirectoryCommandInfo
	Inherits CommandInfo

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(directoryName As String, filter As String)
		Me._directoryName = directoryName
		Me._filter = filter
	End Sub

	Private _directoryName As String
	''' <summary>
	''' Gets or sets the directory in which files will be uploaded.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("Directory name")> _
 <Description("Directory name of files to be uploaded.")> _
 <Category("Behavior")> _
	Public Property DirectoryName() As String
		Get
			Return _directoryName
		End Get
		Set(value As String)
			_directoryName = value
		End Set
	End Property


	Private _filter As String
	''' <summary>
	''' Gets or sets the filter, if any, used to select the files to
	''' be uploaded.
	''' </summary>
	''' 
	<DataMember()> _
	<CommandArgument()> _
 <DisplayName("Filter")> _
 <Description("File name filter.")> _
 <Category("Behavior")> _
	Public Property Filter() As String
		Get
			Return _filter
		End Get
		Set(value As String)
			_filter = value
		End Set
	End Property

	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: Upload {1}", Index, DirectoryName)
	End Function

	Public Overrides ReadOnly Property ObjectName As String
		Get
			Return _directoryName
		End Get
	End Property

	Public Overrides ReadOnly Property Value As Object
		Get
			Return _filter
		End Get
	End Property
End Class
