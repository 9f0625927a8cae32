' WPF validation rule that accepts whole numbers greater than zero, or zero and above when
' IncludeZero is set, converting the bound value with CDbl and CInt.
Imports System.Globalization
Imports System.Windows.Controls

Public Class PositiveIntegerValidationRule
    Inherits ValidationRule

    ''' <summary>
    ''' Leaves IncludeZero False, so zero is rejected by default.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal includeZero As Boolean)
        Me._includeZero = includeZero
    End Sub

    ''' <summary>
    ''' Backing field shared by both constructors and the IncludeZero property.
    ''' </summary>
    Private _includeZero As Boolean = False

    Public Property IncludeZero As Boolean
        Get
            Return _includeZero
        End Get
        Set(ByVal value As Boolean)
            _includeZero = value
        End Set
    End Property

    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
        Try
            ' Input with a fractional part such as "2.5" is rejected before CInt. Nothing becomes
            ' 0. Values that cannot be converted or are out of range throw and land in the Catch.
            If CDbl(value) <> Math.Truncate(CDbl(value)) Then
                Return New ValidationResult(False, "Please enter an integer.")
            End If
            ' Example: "7" passes the fraction check and becomes 7, and "2.0" also passes and
            ' becomes 2.
            Dim v = CInt(value)
            ' With IncludeZero False, 0 fails and 1 passes; with it True, 0 passes and -1 fails.
            If (Not Me.IncludeZero AndAlso v > 0) OrElse (Me.IncludeZero AndAlso v >= 0) Then
                Return ValidationResult.ValidResult
            Else
                If Me.IncludeZero Then
                    Return New ValidationResult(False, "Please enter positive integer greater than or equal to zero.")
                Else
                    Return New ValidationResult(False, "Please enter positive integer greater than zero.")
                End If
            End If
        Catch ex As Exception
            Return New ValidationResult(False, "Please enter an integer.")
        End Try
    End Function

End Class
