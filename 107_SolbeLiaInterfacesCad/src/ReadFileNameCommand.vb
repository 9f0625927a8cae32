Imports System.ComponentModel
Imports System.Runtime.Serialization

''' <summary>
'''  Represent a command used to read file name of CAD documents. 
''' </summary>
<DataContract, CommandType(CommandType.ReadFileName), SelectionType(SelectionType.Document)>
Public Class ReadFileNameCommand
    Inherits ModelingCommand

    ''' <summary>
    ''' Creates new instance of the <see cref="ReadFileNameCommand" /> class.
    ''' </summary>
    Public Sub New()
    End Sub


    ''' <summary>
    ''' A result value, unrelated to DocumentCommand.FileName, which this class does not
    ''' inherit.
    ''' </summary>
    Private _fileName As String
    ''' <summary>
    ''' Gets or sets file name of the CAD document.
    ''' </summary>
    <DataMember, Category("Result"), DisplayName("File name")>
    <Description("File name of active document.")>
    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
        End Set
    End Property

    ''' <summary>
    ''' No object is named; the file name comes back through Value, which stays null until
    ''' FileName is set.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _fileName
        End Get
    End Property

    ''' <summary>
    ''' Both flags are fixed to True for this command.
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
