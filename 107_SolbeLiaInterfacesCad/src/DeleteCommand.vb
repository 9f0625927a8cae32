' DeleteCommand is an abstract base for delete commands: it only forwards the selection to
' SelectionCommand and fixes Value to an empty string. DeleteFeatureCommand derives from it and
' adds three Boolean options, Absorbed, Advanced and Children. Each option is both a command
' argument and a serialized data member, and each defaults to False. Its effective selection is
' resolved through ComponentSelectionName.
Imports System.ComponentModel

<System.Runtime.Serialization.DataContract()>
Public MustInherit Class DeleteCommand
    Inherits SelectionCommand

    Protected Sub New()
    End Sub

    Protected Sub New(ByVal selectionName As String)
        MyBase.New(selectionName)
    End Sub

    ''' <summary>
    ''' A delete carries no new value, so every derived delete command reports an empty string
    ''' unless it overrides this.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return String.Empty
        End Get
    End Property

End Class

<System.Runtime.Serialization.DataContract>
<CommandType(CommandType.DeleteFeature)>
<Description("Delete a feature.")>
<SelectionType(SelectionType.Feature)>
<SelectionType(SelectionType.DrawingView)>
<SelectionType(SelectionType.DrawingSheet)>
Public Class DeleteFeatureCommand
    Inherits DeleteCommand

    ''' <summary>
    ''' This option and the two that follow are plain flags. A command built with either constructor
    ''' leaves all three False until they are set.
    ''' </summary>
    Private _Absorbed As Boolean
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property Absorbed() As Boolean
        Get
            Return _Absorbed
        End Get
        Set(ByVal value As Boolean)
            _Absorbed = value
        End Set
    End Property

    Private _Advanced As Boolean
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property Advanced() As Boolean
        Get
            Return _Advanced
        End Get
        Set(ByVal value As Boolean)
            _Advanced = value
        End Set
    End Property

    Private _Children As Boolean
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property Children() As Boolean
        Get
            Return _Children
        End Get
        Set(ByVal value As Boolean)
            _Children = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal selectionName As String)
        MyBase.New(selectionName)
    End Sub

    ''' <summary>
    ''' The selection is passed through the same ComponentSelectionName rule that the component
    ''' commands use.
    ''' </summary>
    Public Overrides ReadOnly Property EffectiveSelectionName() As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property
End Class
