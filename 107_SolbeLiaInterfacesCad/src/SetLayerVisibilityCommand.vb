Imports System.ComponentModel
Imports System.Runtime.Serialization


''' <summary>
''' Represents a command used to change visibility of specified layer.
''' </summary>
''' <remarks>If <see cref="SelectionCommand.SelectionName"/> is not specified, visibility of the layer in active window is modified.</remarks>
<DataContract, CommandType(CommandType.SetLayerVisibility), SelectionType(SelectionType.Drawing)>
Public Class SetLayerVisibilityCommand
    Inherits SelectionCommand

    ''' <summary>
    ''' Creates new instance of the <see cref="SetLayerVisibilityCommand" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates new instance of the <see cref="SetLayerVisibilityCommand" /> class using specified selection name, layer name and new layer visibility.
    ''' </summary>
    ''' <param name="selectionName">Name of the selection.</param>
    ''' <param name="layerName">Name of the layer.</param>
    ''' <param name="visibility">Value indicating if layer should be visible.</param>
    Public Sub New(selectionName As String, layerName As String, visibility As Boolean)
        MyBase.New(selectionName)
        _layerName = layerName
        _visibility = visibility
    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves this False, so the layer is asked to be hidden
    ''' unless Visibility is set.
    ''' </summary>
    Private _visibility As Boolean
    ''' <summary>
    ''' Gets or sets value indicating if layer should be visible.
    ''' </summary>
    <DataMember, CommandArgument(), Value(True), Category("Behavior"), DisplayName("Layer visibility")>
    <Description("New value of layer visibility.")>
    Public Property Visibility() As Boolean
        Get
            Return _visibility
        End Get
        Set(value As Boolean)
            _visibility = value
        End Set
    End Property

    Private _layerName As String
    ''' <summary>
    ''' Gets or sets name of the layer.
    ''' </summary>
    <DataMember, CommandArgument(), ObjectName(True), Category("Behavior"), DisplayName("Layer name")>
    <Description("Name of the layer.")>
    Public Property LayerName() As String
        Get
            Return _layerName
        End Get
        Set(value As String)
            _layerName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets effective selection name used by the command.
    ''' </summary>
    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' The effective selection comes from SelectionName through ComponentSelectionName,
            ' not from the layer name, unlike ActivateSheetCommand, which uses its sheet name.
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    ''' <summary>
    ''' Value is the visibility flag boxed as Boolean and ObjectName the layer name, matching
    ''' the Value and ObjectName attributes.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return _visibility
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _layerName
        End Get
    End Property
End Class
