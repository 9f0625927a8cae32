' Checks an entered activation code against a four-groups-of-four pattern and gives back a
' translated error message when the text is empty or does not fit.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.EnterpriseLibrary
Imports Microsoft.Practices.Unity

Namespace SolbeLia.ObveVik
    Public Class ActivationCodeValidationRule
        Inherits ValidationRule

#Region "Construction and initialization"
        Public Sub New()
        End Sub

#End Region

#Region "Public methods"
        Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
            Dim text = CStr(value)

            If String.IsNullOrEmpty(text) Then
                Return New ValidationResult(False, Me.GetTranslatedMessage())
            End If

            ' Each group is four word characters, letters, digits or underscore, joined by
            ' hyphens; "ABCD-1234-EFGH-5678" passes, "ABC-1234-EFGH-5678" fails.
            Const PATTERN As String = "\w{4}-\w{4}-\w{4}-\w{4}"

            Dim regex As New Regex(PATTERN)

            ' The pattern has no anchors, so IsMatch also accepts text with extra characters
            ' around a matching code, such as " ABCD-1234-EFGH-5678 x".
            If regex.IsMatch(text) Then
                Return ValidationResult.ValidResult
            End If

            Return New ValidationResult(False, Me.GetTranslatedMessage())
        End Function

#End Region

#Region "Private methods"
        Private Function GetTranslatedMessage() As String
            ' The translation provider is resolved from the container on each failed check, so a
            ' container must be set up before validation runs.
            Dim translationProvider As ITranslationProvider = Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
            Return translationProvider.Translate("Security.ValidationRule.ValidationResultMessage")
        End Function
#End Region
    End Class
End Namespace
