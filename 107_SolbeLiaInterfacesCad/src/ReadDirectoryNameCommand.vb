Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
'''  Represent a command used to read directory name of CAD documents. 
''' </summary>
<DataContract, CommandType(CommandType.ReadDirectoryName), SelectionType(SelectionType.Document)>
Public Class ReadDirectoryNameCommand
    Inherits ModelingCommand

    ''' <summary>
    ''' Creates new instance of the <see cref="ReadDirectoryNameCommand" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' A result value, unrelated to DocumentPrefixCommand.DirectoryName, which this class does
    ''' not inherit.
    ''' </summary>
    Private _directoryName As String
    ''' <summary>
    ''' Gets or sets directory name of the CAD document.
    ''' </summary>
    <DataMember, Category("Result"), DisplayName("Directory name")>
    <Description("Directory name of active document.")>
    Public Property DirectoryName() As String
        Get
            Return _directoryName
        End Get
        Set(value As String)
            _directoryName = value
        End Set
    End Property

    ''' <summary>
    ''' The command names no object; its output is reported through Value, which stays null
    ''' until DirectoryName is set.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _directoryName
        End Get
    End Property

    ''' <summary>
    ''' Both flags are fixed to True here and have no setter.
    ''' </summary>
    Public Overrides ReadOnly Property WaitUntilCompleted() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property WriteValueToSource() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
