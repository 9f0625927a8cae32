''' <summary>
''' Reads custom properties of an assembly, document or component into a named range. The rows read
''' are held in CustomProperties, a list of string arrays that is tied to TargetRangeName for
''' writing. ListMode controls how that list is applied and starts at Clear. None of the four
''' properties is a DataMember, so none is serialized with the command. Value is the range name, and
''' ObjectName is the effective selection.
''' </summary>
<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.ReadCustomProperties)> _
<SelectionType(SelectionType.Assembly)> _
<SelectionType(SelectionType.Document)> _
<SelectionType(SelectionType.Component)> _
Public Class ReadCustomPropertiesCommand
    Inherits SelectionCommand

    Public Sub New()
    End Sub

    Public Sub New(ByVal selectionname As String)
        MyBase.New(selectionname)
    End Sub

    ''' <summary>
    ''' TargetRangeName is a command argument and the command's value, but it is not serialized.
    ''' </summary>
    Private _targetRangeName As String
    ''' <summary>
    ''' The name of the excel range where the properties and values will be written.
    ''' </summary>
    <CommandArgument(True), [Value](True)>
    Public Property TargetRangeName() As String
        Get
            Return _targetRangeName
        End Get
        Set(ByVal value As String)
            _targetRangeName = value
        End Set
    End Property

    Private _customProperties As System.Collections.Generic.List(Of String())
    ''' <summary>
    ''' Each element is one string array per property row. The attributes tie this list to
    ''' TargetRangeName as a write target and name ListMode as the property that holds its mode.
    ''' </summary>
    <ListPropertyName("TargetRangeName", ListPropertyType.Write), ListModePropertyName("ListMode")> _
    Public Property CustomProperties() As System.Collections.Generic.List(Of String())
        Get
            Return _customProperties
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of String()))
            _customProperties = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Clear, so a command that never sets ListMode uses Clear.
    ''' </summary>
    Private _listMode As ListMode = ListMode.Clear
    <CommandArgument()>
    Public Property ListMode() As ListMode
        Get
            Return _listMode
        End Get
        Set(ByVal value As ListMode)
            _listMode = value
        End Set
    End Property

    Private _configurationName As String
    <CommandArgument()>
    Public Property ConfigurationName() As String
        Get
            Return _configurationName
        End Get
        Set(ByVal value As String)
            _configurationName = value
        End Set
    End Property


    Public Overloads Overrides ReadOnly Property Value As Object
        Get
            Return TargetRangeName
        End Get
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' ObjectName reuses the effective selection, so both report the same
            ' component-resolved name.
            Return EffectiveSelectionName
        End Get
    End Property

End Class
