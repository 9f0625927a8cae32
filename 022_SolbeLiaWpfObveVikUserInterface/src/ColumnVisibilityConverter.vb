' Maps a bound value to column visibility: Nothing or False collapses the column, and anything
' CBool reads as True shows it. The constructor is private, so the shared Instance is the only
' object of this class.
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

Public Class ColumnVisibilityConverter
	Implements IValueConverter

	Public Shared ReadOnly Instance As ColumnVisibilityConverter = New ColumnVisibilityConverter

	Private Sub New()
	End Sub

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
		Return If(value Is Nothing OrElse CBool(value) = False, Visibility.Collapsed, Visibility.Visible)
	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
		' DoNothing leaves the bound source unchanged when the visibility target changes.
		Return Binding.DoNothing
	End Function
End Class
