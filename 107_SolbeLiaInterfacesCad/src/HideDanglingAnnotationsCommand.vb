''' <summary>
''' A command with no selection arguments that asks to hide dangling annotations; both its object
''' name and its value are empty strings.
''' </summary>
<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.HideDanglingAnnotations)> _
<SelectionType(SelectionType.Unknown)> _
<SelectionType(SelectionType.Document)> _
Public Class HideDanglingAnnotationsCommand
    Inherits ModelingCommand

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Hide Dangling Annotations", Index)
    End Function

End Class
