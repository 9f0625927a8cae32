' Registers a PdmLoginCommand subclass under CommandType.PdmLoginEx with an Unknown selection
' type; it carries no value of its own.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<CommandTypeAttribute(CommandType.PdmLoginEx)>
<SelectionTypeAttribute(SelectionType.Unknown, 1)>
<DataContract> _
Public Class PdmLoginExCommand
    Inherits PdmLoginCommand

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return GetCommandArgumentString(Nothing)
        End Get
    End Property

    Public Overrides ReadOnly Property Value() As Object
        Get
            ' Value is always Nothing, so callers get no payload.
            Return Nothing
        End Get
    End Property
End Class
