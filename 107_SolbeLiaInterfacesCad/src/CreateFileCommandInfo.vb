Imports SolbeLia.Interfaces.Cad.Command
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' <summary>
''' Represents data for the CreateFile command.  This command is used to specify a file to be downloaded to an active document.
''' </summary>
''' 
<CommandType(CommandType.CreateFile)> _
<DataContract()> _
<SelectionType(SelectionType.Document)> _
Public Class CreateFileCommandInfo
	Inherits CommandInfo

	Public Sub New()
		MyBase.New()
	End Sub
	''' <summary>
	''' Represents data for the CreateFile command.  This command is used to specify a file to be downloaded to an active document.
	''' </summary>
	''' <param name="downloadUri">Url from which the file can be downloaded.</param>
	''' <param name="fileName">Name of the file</param>
	Public Sub New(downloadUri As Uri, fileName As String)
		Me._downloadUri = downloadUri
		Me._fileName = fileName
	End Sub

	Private _downloadUri As Uri
	''' <summary>
	''' Gets or sets the url from which a file can be downloaded.
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("Download url")> _
 <Description("Url from which the file can be downloaded.")> _
 <Category("Behavior")> _
	Public Property DownloadUrl() As Uri
		Get
			Return _downloadUri
		End Get
		Set(value As Uri)
			_downloadUri = value
		End Set
	End Property


	Private _fileName As String
	''' <summary>
	''' Gets or sets the display name
	''' </summary>
	''' 
	<DataMember()> _
 <DisplayName("Filename")> _
 <Description("Filename to show in file list.")> _
 <Category("Behavior")> _
	Public Property FileName() As String
		Get
			Return _fileName
		End Get
		Set(value As String)
			_fileName = value
		End Set
	End Property

	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: Create file for downloading {1}", Index, DownloadUrl)
	End Function

	Public Overrides ReadOnly Property ObjectName As String
		Get
			Return If(_downloadUri Is Nothing, String.Empty, _downloadUri.ToString)
		End Get
	End Property

	Public Overrides ReadOnly Property Value As Object
		Get
			Return _fileName
		End Get
	End Property
End Class
