' One-way converter that turns an integer level into a left margin of level times Indent. For
' example, level 2 with Indent 16 yields Thickness(32, 0, 0, 0).
Imports System.Windows.Data
Imports System.Windows

Public Class LevelToIndentConverter
    Implements IValueConverter

    Private _indent As Double

    Public Property Indent() As Double
        Get
            Return _indent
        End Get
        Set(value As Double)
            _indent = value
        End Set
    End Property

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        ' CInt treats Nothing as 0, rounds non-integral numbers and throws on text that is not
        ' numeric.
        Dim tn As Thickness = New Thickness(CInt(value) * _indent, 0, 0, 0)

        Return tn
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        Return Binding.DoNothing
    End Function
End Class
