' Resolves lightweight components of the selected document or component. The optional status
' string is stored in ResolveStatus and returned as Value. ResolveStatus is serialized but carries
' no CommandArgument attribute. The selection is resolved through the component rule.
Imports System.ComponentModel

<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.ResolveLightweightComponents)> _
<SelectionType(SelectionType.Unknown)> _
<SelectionType(SelectionType.Component)> _
<SelectionType(SelectionType.Document)> _
Public Class ResolveLightweightComponentsCommand
    Inherits SelectionCommand

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new command to resolve lightweight components of a document based on a selection.
    ''' </summary>
    ''' <param name="selectionName">The full path of the document.</param>
    Public Sub New(ByVal selectionName As String, ByVal status As String)
        MyBase.New(selectionName)
        ' The status is kept as free text. Nothing here restricts which strings are accepted.
        _resolveStatus = status
    End Sub

    Private _resolveStatus As String

    <System.Runtime.Serialization.DataMember()> _
    <Description("Document or component resolve status.")> _
    Public Property ResolveStatus() As String
        Get
            Return Me._resolveStatus
        End Get
        Set(ByVal value As String)
            Me._resolveStatus = value
        End Set
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Value As Object
        Get
            ' Value is the raw status string. It is Nothing when the default constructor is used
            ' and the property is never set.
            Return _resolveStatus
        End Get
    End Property

End Class
