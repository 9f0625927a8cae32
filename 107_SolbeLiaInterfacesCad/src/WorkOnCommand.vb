''' <summary>
''' Names the document that later commands should work on. The name is both the serialized argument
''' and the ObjectName. Value is Nothing because the command sets no value. A null or empty name is
''' shown by ToString as clearing the virtual document.
''' </summary>
<System.Runtime.Serialization.DataContract>
<CommandType(CommandType.WorkOn)>
<SelectionType(SelectionType.Document)>
Public Class WorkOnCommand
    Inherits Command

    Public Sub New()
    End Sub

    Public Sub New(ByVal documentName As String)
        _documentName = documentName
    End Sub

    Private _documentName As String

    <CommandArgument(), ObjectName(True), System.Runtime.Serialization.DataMember()>
    Public Property DocumentName() As String
        Get
            Return _documentName
        End Get
        Set(ByVal value As String)
            _documentName = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _documentName
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            ' The command carries no value, so Nothing is returned rather than an empty string.
            Return Nothing
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' String.IsNullOrEmpty treats Nothing and "" the same way, so both produce the "clear
        ' virtual document" text.
        If String.IsNullOrEmpty(_documentName) Then
            Return String.Format("Command {0}: WorkOn (clear virtual document)", Index)
        End If

        Return String.Format("Command {0}: WorkOn {1}", Index, _documentName)
    End Function

End Class
