Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
'''    Represents a command copying a file. 
''' </summary>
<DataContract, CommandType(CommandType.CopyFile), SelectionType(SelectionType.Unknown)>
Public Class CopyFileCommand
    Inherits Command


    ''' <summary>
    ''' Overwrite is on by default for instances built here. Deserialization does not run this
    ''' constructor, so data without an Overwrite member leaves it False.
    ''' </summary>
    Public Sub New()
        Me._overwrite = True
    End Sub

    Private _targetPath As String
    ''' <summary>
    ''' Gets or sets path of destination file.
    ''' </summary>
    <DataMember, CommandArgument()> <Value(True)>
    Public Property TargetPath() As String
        Get
            Return _targetPath
        End Get
        Set(value As String)
            _targetPath = value
        End Set
    End Property

    Private _sourcePath As String
    ''' <summary>
    ''' Gets or sets path of source file.
    ''' </summary>
    <DataMember, CommandArgument()> <ObjectName(True)>
    Public Property SourcePath() As String
        Get
            Return _sourcePath
        End Get
        Set(value As String)
            _sourcePath = value
        End Set
    End Property

    Private _overwrite As Boolean
    ''' <summary>
    ''' Gets or sets value indicating if existing target file should be overwritten by source file.
    ''' </summary>
    <DataMember, CommandArgument(True)>
    Public Property Overwrite() As Boolean
        Get
            Return _overwrite
        End Get
        Set(value As Boolean)
            _overwrite = value
        End Set
    End Property

    ''' <summary>
    ''' Value is the destination and ObjectName the source, matching the Value and ObjectName
    ''' attributes on TargetPath and SourcePath.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return TargetPath
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return SourcePath
        End Get
    End Property
End Class
