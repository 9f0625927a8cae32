''' <summary>
''' Writes custom properties from a named range onto an assembly, document or component.
''' SourceRangeName names that range and is the command's value. Properties is linked to it for
''' reading and holds one string array per row. Neither property is a DataMember, so neither is
''' serialized with the command. ObjectName repeats the component-resolved selection.
''' </summary>
<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.SetCustomProperties)> _
<SelectionType(SelectionType.Assembly)> _
<SelectionType(SelectionType.Document)> _
<SelectionType(SelectionType.Component)>
Public Class SetCustomPropertiesCommand
    Inherits SelectionCommand

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectionname As String)
        MyBase.New(selectionname)
    End Sub

    Private _sourceRangeName As String
    ''' <summary>
    ''' The name of the excel range where the properties and values are read.
    ''' </summary>
    <CommandArgument(True)> <Value(True)>
    Public Property SourceRangeName() As String
        Get
            Return _sourceRangeName
        End Get
        Set(ByVal value As String)
            _sourceRangeName = value
        End Set
    End Property

    Private _properties As System.Collections.Generic.List(Of String())
    ''' <summary>
    ''' Marked as a read list tied to SourceRangeName, so its rows come from that range.
    ''' </summary>
    <CommandArgument()>
    <ListPropertyName("SourceRangeName", ListPropertyType.Read)>
    Public Property Properties() As System.Collections.Generic.List(Of String())
        Get
            Return _properties
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of String()))
            _properties = value
        End Set
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _sourceRangeName
        End Get
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Same as EffectiveSelectionName, so both report the component-resolved name.
            Return EffectiveSelectionName
        End Get
    End Property
End Class
