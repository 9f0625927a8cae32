' Carries a resolve status string for a selection command accepted on document, component or
' unknown selections; the status is serialized and doubles as the command's Value.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<CommandTypeAttribute(CommandType.ResolveAllLightweight)>
<SelectionTypeAttribute(SelectionType.Document, 1)>
<SelectionTypeAttribute(SelectionType.Component, 1)>
<SelectionTypeAttribute(SelectionType.Unknown, 1)>
<DataContract> _
Public Class ResolveAllLightweightCommand
    Inherits SelectionCommand

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the selection name to the base and stores status unchanged, so Nothing stays Nothing.
    ''' </summary>
    Public Sub New(selectionName As String, status As String)
        MyBase.New(selectionName)
        _resolveStatus = status
    End Sub

    Private _resolveStatus As String

    <DataMember()>
    <Description("Document or component resolve status.")>
    Public Property ResolveStatus As String
        Get
            Return _resolveStatus
        End Get
        Set(value As String)
            _resolveStatus = value
        End Set
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            ' The effective name is the selection name mapped through ComponentSelectionName,
            ' replacing the base behaviour.
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return _resolveStatus
        End Get
    End Property
End Class
