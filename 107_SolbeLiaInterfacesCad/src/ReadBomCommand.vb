Imports System.Runtime.Serialization
''' <summary>
'''  Represents a command used to read BOMs from CAD documents. 
''' </summary>
<DataContract, CommandType(CommandType.ReadBom), SelectionType(SelectionType.Assembly), SelectionType(SelectionType.Document), SelectionType(SelectionType.Component)>
Public Class ReadBomCommand
    Inherits DocumentCommand

    ''' <summary>
    '''  Creates new instance of the <see cref="ReadBomCommand" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only inherited members carry DataMember; BomName and the other properties of this class
    ''' are not serialized.
    ''' </summary>
    Private _BomName As String
    ''' <summary>
    '''  Gets or sets filter string of the BOM part or get of the query. The general format of specification string is
    '''  PropertyName=Value~PropertyName2~PropertyName3.
    ''' </summary>
    <CommandArgument(True)>
    Public Property BomName() As String
        Get
            Return Me._BomName
        End Get
        Set(value As String)
            Me._BomName = value
        End Set
    End Property

    Private _targetRangeName As String
    ''' <summary>
    '''  Gets or sets name of the range the BOM should be written to.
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
    ''' ListPropertyName and ListModePropertyName refer to TargetRangeName and ListMode by
    ''' string, so renaming either property means changing these strings too.
    ''' </summary>
    Private _bom As List(Of String())
    ''' <summary>
    '''  Gets or sets list representing BOM data.
    ''' </summary>
    <ListPropertyName("TargetRangeName", ListPropertyType.Write), ListModePropertyName("ListMode")>
    Public Property Bom() As List(Of String())
        Get
            Return Me._bom
        End Get
        Set(value As List(Of String()))
            Me._bom = value
        End Set
    End Property

    ''' <summary>
    ''' The Clear initializer runs only with the constructor; deserialization skips it and
    ''' leaves the enum's zero value.
    ''' </summary>
    Private _listMode As ListMode = ListMode.Clear
    ''' <summary>
    '''  Gets or sets indication of the list values should be 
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
