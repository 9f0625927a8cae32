' Collects validation errors and warnings as message lists. Add merges another instance, IsValid
' treats any message of either kind as failure, and ToString joins the messages for display.
Imports System.Text

Public Class ValidationInfo
    Private _errors As List(Of String)
    Private _warnings As List(Of String)

    Public Sub New()
        Me._errors = New List(Of String)
        Me._warnings = New List(Of String)
    End Sub

    Public ReadOnly Property Errors() As List(Of String)
        Get
            Return _errors
        End Get
    End Property

    Public ReadOnly Property Warnings() As List(Of String)
        Get
            Return _warnings
        End Get
    End Property

    Public Sub Add(ByVal other As ValidationInfo)
        _errors.AddRange(other._errors)
        _warnings.AddRange(other._warnings)
    End Sub

    ''' <summary>
    ''' Warnings alone make IsValid False, which is why ParameterValidationRule reports a
    ''' warnings-only parameter as invalid.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _errors.Count = 0 And
                _warnings.Count = 0
        End Get
    End Property

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder()

        'enqueue errors before warnings
        Dim messages As New Queue(Of String)(_errors.Union(_warnings))

        ' Union drops repeats: errors ["A"] and warnings ["B","A"] print as A then B on two lines,
        ' the last without a trailing line break; no messages give an empty string.
        While messages.Count > 1
            sb.AppendLine(messages.Dequeue())
        End While

        If messages.Count > 0 Then
            sb.Append(messages.Dequeue())
        End If

        Return sb.ToString
    End Function

End Class
