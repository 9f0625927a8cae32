Imports System.Runtime.Serialization

''' <summary>
'''    Represents a command deleting a file. 
''' </summary>
<DataContract, CommandType(CommandType.DeleteFile), SelectionType(SelectionType.Unknown)>
Public Class DeleteFileCommand
    Inherits Command

    Public Sub New()
    End Sub

    Private _Path As String
    ''' <summary>
    ''' Gets ou sets path of the file to delete.
    ''' </summary>
    <DataMember, CommandArgument(), Value(True)>
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(value As String)
            _Path = value
        End Set
    End Property

    ''' <summary>
    ''' Without a DataMember attribute the handle object is not serialized; the string Handle
    ''' below is the serialized way to name the target.
    ''' </summary>
    Private _FileHandle As FileHandle
    ''' <summary>
    ''' Gets or sets handle of the file which should be modified by command.
    ''' </summary>
    <ObjectHandle("Handle", ObjectHandleType.Reference)>
    Public Property FileHandle() As FileHandle
        Get
            Return Me._FileHandle
        End Get
        Set(value As FileHandle)
            Me._FileHandle = value
        End Set
    End Property

    Private _Handle As String
    ''' <summary>
    ''' Gets or sets value used to find the assembly component to modify.
    ''' </summary>
    <DataMember, CommandArgument(), ObjectName(True)>
    Public Property Handle() As String
        Get
            Return Me._Handle
        End Get
        Set(value As String)
            Me._Handle = value
        End Set
    End Property

    ''' <summary>
    ''' Value is the path and ObjectName the handle string, so a command that names its target
    ''' only through FileHandle reports a null ObjectName.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Path
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Handle
        End Get
    End Property

End Class
