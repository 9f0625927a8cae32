' Validates an activation code typed into a WPF binding. Null or empty input fails. Other input
' passes if it contains four groups of four word characters joined by hyphens, and a failure
' carries a fixed English message.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.Library.Application
    <Obsolete()>
    Public Class ActivationCodeValidationRule
        Inherits ValidationRule

#Region "Constructors"

        Public Sub New()
        End Sub

#End Region

#Region "Methods"

        Public Overrides Function Validate(value As Object, cultureInfo As CultureInfo) As ValidationResult
            Dim v As String = value

            If String.IsNullOrEmpty(v) Then
                Return New ValidationResult(False, GetTranslatedMessage())
            End If

            Dim pattern As String = "\w{4}-\w{4}-\w{4}-\w{4}"
            Dim r As New Regex(pattern)
            ' IsMatch is unanchored, so "ABCD-1234-EFGH-5678" passes, and so does any longer text
            ' that contains such a run.
            If r.IsMatch(v) Then
                Return ValidationResult.ValidResult
            Else
                Return New ValidationResult(False, GetTranslatedMessage())
            End If
        End Function

        Private Function GetTranslatedMessage() As String
            Return "Activation code is not valid."
        End Function

#End Region

    End Class

End Namespace
