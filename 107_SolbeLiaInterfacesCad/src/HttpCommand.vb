' Defines an abstract HTTP command that holds credentials, a URL, a status code and a response
' list, along with concrete commands for GET, POST, PUT, PATCH, DELETE, file download and file
' upload. The base class holds all shared state. Each subclass adds at most a payload, a parse
' flag or a file path, and may override whether the value or lists are written back to the source.
' Attributes tie Response to the list named in ResultListName and to the mode held in
' ResultListMode. Value exposes the status code as a boxed Integer.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Common

''' <summary>
''' Base clase for Http commands.
''' </summary>
''' 
<DataContract()>
Public MustInherit Class HttpCommand

    Inherits Command

    Implements IHttpCommand


#Region " Declarations "

    ''' <summary>
    ''' Credentials exposed through IHttpCommand are kept as plain strings; the properties over them
    ''' are data members, so both values travel with a serialized command.
    ''' </summary>
    Private _userName As String
    Private _passWord As String


    ''' <summary>
    ''' ResultListName and ResultListMode are the properties that the attributes on Response point
    ''' to for writing the response list.
    ''' </summary>
    Private _ResultListName As String
    ''' <summary>
    ''' Each response row is a String array; it stays Nothing until something assigns it, because no
    ''' constructor creates the list.
    ''' </summary>
    Private _Response As IList(Of String())
    Private _ResultListMode As ListMode
    Private _requestUrl As String
    ''' <summary>
    ''' Zero until set; both StatusCode and the Value override read this field.
    ''' </summary>
    Private _statusCode As Integer

#End Region ' Declarations


#Region " Public interface "

    ''' <summary>
    ''' Sets the default list mode to Clear through the property, and every subclass constructor
    ''' chains here, so all HTTP commands start with that mode; DataContractSerializer skips
    ''' constructors, so a deserialized command takes the mode from its serialized member instead.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.ResultListMode = ListMode.Clear
    End Sub


    ''' <summary>
    ''' User name needed to authenticate 
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    Public Property Username As String Implements IHttpCommand.Username
        Get
            Return _userName
        End Get
        Set(value As String)
            _userName = value
        End Set
    End Property


    ''' <summary>
    ''' Password used to authenticate the user
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    Public Property Password As String Implements IHttpCommand.Password
        Get
            Return _passWord
        End Get
        Set(value As String)
            _passWord = value
        End Set
    End Property


    ''' <summary>
    ''' Name of list to receive response.
    ''' </summary>

    <DataMember()>
    Public Property ResultListName As String
        Get
            Return _ResultListName
        End Get
        Set(value As String)
            _ResultListName = value
        End Set
    End Property


    ''' <summary>
    ''' Not a data member, so the response itself is not serialized; the attributes name
    ''' ResultListName as the list to write and ResultListMode as the mode to use.
    ''' </summary>
    <ListPropertyName("ResultListName", ListPropertyType.Write)>
    <ListModePropertyName("ResultListMode")>
    Public Property Response As IList(Of String())
        Get
            Return _Response
        End Get
        Set(value As IList(Of String()))
            _Response = value
        End Set
    End Property


    ''' <summary>
    ''' Marked CommandArgument(True), unlike the other arguments here; its starting value comes from
    ''' the constructor.
    ''' </summary>
    <DataMember()>
    <CommandArgument(True)>
    Public Property ResultListMode As ListMode
        Get
            Return _ResultListMode
        End Get
        Set(value As ListMode)
            _ResultListMode = value
        End Set
    End Property


    <DataMember()>
    <CommandArgument()>
    Public Property Url As String
        Get
            Return _requestUrl
        End Get
        Set(value As String)
            _requestUrl = value
        End Set
    End Property


    ''' <summary>
    ''' Marked Value(True), matching the Value override, which returns this same status code.
    ''' </summary>
    <DataMember()>
    <Value(True)>
    Public Property StatusCode As Integer
        Get
            Return _statusCode
        End Get
        Set(value As Integer)
            _statusCode = value
        End Set
    End Property


    ''' <summary>
    ''' Returns True, so execution waits for completion; HttpGetFileCommand and HttpPostFileCommand
    ''' override it again with the same result.
    ''' </summary>
    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Returns True; HttpGetFileCommand overrides it to False, while HttpPostFileCommand keeps
    ''' True.
    ''' </summary>
    Public Overrides ReadOnly Property WriteValueToSource As Boolean
        Get
            Return True
        End Get
    End Property


    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Builds the object name from the command arguments through the base helper, passing
            ' Nothing where other commands pass an array of property names.
            Return GetCommandArgumentString(CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


    Public Overrides ReadOnly Property Value As Object
        Get
            ' Reads the field directly rather than going through StatusCode, and boxes it as
            ' Integer.
            Return _statusCode
        End Get
    End Property


#End Region ' Public interface

End Class

#Region " HttpGetCommand "

''' <summary>
''' Http get command.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.HttpGet)>
<SelectionType(SelectionType.Unknown)>
Public Class HttpGetCommand

    Inherits HttpCommand

#Region " Declarations "

    ''' <summary>
    ''' False until set; here it is a settable data member and command argument, whereas
    ''' HttpPostFileCommand has ParseResponse fixed at False.
    ''' </summary>
    Private _parseResponse As Boolean

#End Region ' Declarations

#Region " Public interface "

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Parse response into result list.
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    Public Property ParseResponse As Boolean
        Get
            Return _parseResponse
        End Get
        Set(value As Boolean)
            _parseResponse = value
        End Set
    End Property

#End Region ' Public interface

End Class

#End Region ' HttpGetCommand


#Region " HttpPostCommand "

''' <summary>
''' Http post command.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.HttpPost)>
<SelectionType(SelectionType.Unknown)>
Public Class HttpPostCommand

    Inherits HttpCommand

#Region " Declarations "

    ''' <summary>
    ''' Request body text; the POST, PUT and PATCH commands each declare their own copy instead of
    ''' sharing one in the base class.
    ''' </summary>
    Private _payLoad As String

#End Region ' Declarations

#Region " Public interface "

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Post command payload.
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    Public Property Payload As String
        Get
            Return _payLoad
        End Get
        Set(value As String)
            _payLoad = value
        End Set
    End Property

#End Region ' Public interface

End Class

#End Region ' HttpPostCommand


#Region " HttpPutCommand "

''' <summary>
''' Http put command.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.HttpPut)>
<SelectionType(SelectionType.Unknown)>
Public Class HttpPutCommand

    Inherits HttpCommand


#Region " Declarations "

    Private _payLoad As String

#End Region ' Declarations

#Region " Public interface "

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Put command payload.
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    Public Property Payload As String
        Get
            Return _payLoad
        End Get
        Set(value As String)
            _payLoad = value
        End Set
    End Property

#End Region ' Public interface

End Class

#End Region ' HttpPutCommand


#Region " HttpPatchCommand "

''' <summary>
''' Http patch command.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.HttpPatch)>
<SelectionType(SelectionType.Unknown)>
Public Class HttpPatchCommand

    Inherits HttpCommand


#Region " Declarations "

    Private _payLoad As String

#End Region ' Declarations

#Region " Public interface "

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Patch command payload.
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    Public Property Payload As String
        Get
            Return _payLoad
        End Get
        Set(value As String)
            _payLoad = value
        End Set
    End Property

#End Region ' Public interface

End Class

#End Region ' HttpPatchCommand


#Region " HttpDeleteCommand "

''' <summary>
''' Http delete command.
''' </summary>
''' 
<DataContract()>
<CommandType(CommandType.HttpDelete)>
<SelectionType(SelectionType.Unknown)>
Public Class HttpDeleteCommand

    Inherits HttpCommand

#Region " Declarations "


#End Region ' Declarations

#Region " Public interface "

    ''' <summary>
    ''' Adds nothing to the base class: a DELETE carries only the shared URL, credentials and result
    ''' settings.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region ' Public interface

End Class

#End Region ' HttpDeleteCommand


#Region " HttpGetFileCommand "

''' <summary>
''' http get file command.
''' </summary>

<DataContract()>
<CommandType(CommandType.HttpGetFile)>
<SelectionType(SelectionType.Unknown)>
Public Class HttpGetFileCommand

    Inherits HttpCommand


#Region " Declarations "

    ''' <summary>
    ''' Path of the file in which the response is saved.
    ''' </summary>
    Private _filePath As String

#End Region ' Declarations

#Region " Public interface "

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Name of file in which to save response.
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    Public Property FilePath As String
        Get
            Return _filePath
        End Get
        Set(value As String)
            _filePath = value
        End Set
    End Property


    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' False here, unlike the base class, so the status code value is not written to the source for
    ''' a download.
    ''' </summary>
    Public Overrides ReadOnly Property WriteValueToSource As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Also False; this is the only HTTP command here that overrides WriteListsToSource.
    ''' </summary>
    Public Overrides ReadOnly Property WriteListsToSource As Boolean
        Get
            Return False
        End Get
    End Property

#End Region ' Public interface

End Class

#End Region ' HttpGetFileCommand


#Region " HttpPostFileCommand "

''' <summary>
''' http post file command.
''' </summary>

<DataContract()>
<CommandType(CommandType.HttpPostFile)>
<SelectionType(SelectionType.Unknown)>
Public Class HttpPostFileCommand

    Inherits HttpCommand


#Region " Declarations "

    ''' <summary>
    ''' Path of the file whose content is posted.
    ''' </summary>
    Private _filePath As String

#End Region ' Declarations

#Region " Public interface "

    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Response is not parsed.
    ''' </summary>
    ''' 
    <CommandArgument(True)>
    Public ReadOnly Property ParseResponse As Boolean
        Get
            ' Fixed at False, with no setter and no DataMember, so it can be neither set nor
            ' serialized for this command.
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Name of file containing data to POST
    ''' </summary>
    ''' 
    <DataMember()>
    <CommandArgument()>
    Public Property FilePath As String
        Get
            Return _filePath
        End Get
        Set(value As String)
            _filePath = value
        End Set
    End Property


    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Restates the base class's True; of the HTTP commands, only HttpGetFileCommand turns it off.
    ''' </summary>
    Public Overrides ReadOnly Property WriteValueToSource As Boolean
        Get
            Return True
        End Get
    End Property

#End Region ' Public interface

End Class

#End Region ' HttpPostFileCommand
