#Region " Imports "

Imports System.Windows.Controls

#End Region ' Imports


Imports System.Globalization
''' <summary>
''' Validation rule to test if entered value is valid non zero positive integer or non-negative integer.
''' </summary>
Public Class PositiveIntegerValidationRule

    Inherits ValidationRule


#Region " Construction "

    ''' <summary>
    ''' The parameterless constructor lets XAML create the rule; IncludeZero then defaults to
    ''' False.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal includeZero As Boolean)
        Me._includeZero = includeZero
    End Sub

#End Region ' Construction


#Region " Properties "

    Private _includeZero As Boolean = False
    Public Property IncludeZero() As Boolean
        Get
            Return Me._includeZero
        End Get
        Set(ByVal value As Boolean)
            Me._includeZero = value
        End Set
    End Property


#End Region ' Properties


#Region " Methods "

    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As System.Globalization.CultureInfo) As System.Windows.Controls.ValidationResult

        Try

            ' CInt uses VB conversion: strings parse with the current culture, not
            ' cultureInfo. Input with a fractional part such as "2.5" is rejected before
            ' conversion. Nothing gives 0.
            If CDbl(value) <> Math.Truncate(CDbl(value)) Then
                Return New ValidationResult(False, "Please enter an integer.")
            End If
            Dim val As Integer = CInt(value)

            If (Me.IncludeZero AndAlso val >= 0) OrElse (Not Me.IncludeZero AndAlso val > 0) Then
                Return ValidationResult.ValidResult
            Else
                If Me.IncludeZero Then
                    Return New ValidationResult(False, "Please enter positive integer greater than or equal to zero.")
                Else
                    Return New ValidationResult(False, "Please enter positive integer greater than zero.")
                End If
            End If

        Catch
            ' Catches non-numeric text, empty strings and values outside the Integer range.
            Return New ValidationResult(False, "Please enter an integer.")

        End Try

    End Function


#End Region ' Methods

End Class
