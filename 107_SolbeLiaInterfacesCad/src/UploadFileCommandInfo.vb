Imports SolbeLia.Interfaces.Cad.Command
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' <summary>
''' Represents data for the UploadFile command; Uploads a file to a specified location.
''' </summary>
''' 
<CommandType(CommandType.UploadFile)> _
<DataContract()> _
<SelectionType(SelectionType.Document)> _
Public Class UploadFileCommandInfo
	Inherits DocumentCommandInfo

	Sub New()
		MyBase.New()
	End Sub

	Sub New(fileName As String)
		MyBase.New(fileName)
	End Sub

	Private _downloadUrl As String
	''' <summary>
	''' Gets or sets the url from which the upload may be downloaded.
	''' </summary>
	''' 
	<Category("Result")> _
  <Description("Url from which the file can be downloaded.")> _
  <DataMember()> _
  <DisplayName("Download url")> _
	Public Property DownloadUrl() As String
		Get
			Return _downloadUrl
		End Get
		Set(value As String)
			_downloadUrl = value
		End Set
	End Property


	Public Overrides ReadOnly Property Value As Object
		Get
			Return _downloadUrl
		End Get
	End Property


	Public Overrides Function ToString() As String
		Return String.Format("Command {0}: Upload {1}", Index, FileName)
	End Function

End Class
