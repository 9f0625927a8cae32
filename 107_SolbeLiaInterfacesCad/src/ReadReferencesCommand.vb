Imports System.Runtime.Serialization
''' <summary>
'''  Represents a command used to read references to files on which document/part/assembly/drawing depends. 
''' </summary>
<DataContract, CommandType(CommandType.ReadReferences), SelectionType(SelectionType.Assembly), SelectionType(SelectionType.Document), SelectionType(SelectionType.Component)>
Public Class ReadReferencesCommand
    Inherits DocumentCommand

    ''' <summary>
    '''  Creates new instance of the <see cref="ReadReferencesCommand" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Like ReadBomCommand, this class declares no DataMember of its own, so target range, list
    ''' and mode are not serialized.
    ''' </summary>
    Private _targetRangeName As String
    ''' <summary>
    '''  Gets or sets name of the range the reference list should be written to.
    ''' </summary>
    <CommandArgument(), Value(True)>
    Public Property TargetRangeName() As String
        Get
            Return _targetRangeName
        End Get
        Set(value As String)
            _targetRangeName = value
        End Set
    End Property

    ''' <summary>
    ''' The attribute names TargetRangeName and ListMode by string, so renaming either property
    ''' means updating it.
    ''' </summary>
    Private _references As IList(Of String())
    ''' <summary>
    '''  Gets or sets list of references.
    ''' </summary>
    <ListPropertyName("TargetRangeName", ListPropertyType.Write), ListModePropertyName("ListMode")>
    Public Property [References]() As IList(Of String())
        Get
            Return Me._references
        End Get
        Set(value As IList(Of String()))
            Me._references = value
        End Set
    End Property


    ''' <summary>
    ''' Clear is set only when the constructor runs; a deserialized instance holds the enum's
    ''' zero value.
    ''' </summary>
    Private _listMode As ListMode = ListMode.Clear
    ''' <summary>
    ''' Gets or sets indication of the list values should be 
    ''' </summary>
    <CommandArgument()>
    Public Property ListMode() As ListMode
        Get
            Return Me._listMode
        End Get
        Set(value As ListMode)
            Me._listMode = value
        End Set
    End Property
End Class
