Imports System
Imports System.Globalization
Imports System.Windows.Controls

''' <summary>
''' Validation rule for positive integer numbers
''' </summary>
Public Class PositiveIntegerValidationRule
    Inherits ValidationRule

    Private _includeZero As Boolean = False
    Public Property IncludeZero() As Boolean
        Get
            Return _includeZero
        End Get
        Set(ByVal value As Boolean)
            _includeZero = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal includeZero As Boolean)
        _includeZero = includeZero
    End Sub

    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult

        Dim intValue As Integer

        Try
            ' CInt parses strings with the current culture; input with a fractional part such as
            ' "2.5" is rejected before conversion. Nothing gives 0. Non-numeric or out-of-range input
            ' throws and is reported as not an integer.
            If CDbl(value) <> Math.Truncate(CDbl(value)) Then
                Return New ValidationResult(False, "Please enter an integer.")
            End If
            intValue = CInt(value)
            ' Zero passes only with IncludeZero; negative numbers never pass.
            If ((_includeZero AndAlso intValue >= 0) OrElse (intValue > 0)) Then
                Return ValidationResult.ValidResult
            End If

            If (_includeZero) Then
                Return New ValidationResult(False, "Please enter positive integer greater than or equal to zero.")
            End If

            Return New ValidationResult(False, "Please enter positive integer greater than zero.")
        Catch ex As Exception
            Return New ValidationResult(False, "Please enter an integer.")
        End Try
    End Function
End Class
