' Holds a version string as a result-only command: its Version field is the command's Value and it
' names no object. Both WaitUntilCompleted and WriteValueToSource are fixed to True here.
Imports System.Runtime.Serialization

''' <summary>
'''   Represents a command used to read version. 
''' </summary>
<DataContract, CommandType(CommandType.GetVersion), SelectionType(SelectionType.Unknown)>
Public Class GetVersionCommand
    Inherits Command


    Private _version As String
    ''' <summary>
    ''' Gets or sets assembly version.
    ''' </summary>
    <DataMember(), Value(True)>
    Public Property Version As String
        Get
            Return _version
        End Get
        Set
            _version = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads the backing field directly, so it always matches Version and stays Nothing until
    ''' Version is set.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return _version
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Nothing
        End Get
    End Property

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
