' Inverse of the items-to-visibility converter: the target element is visible only while the bound
' collection is missing or empty.
Imports System.Globalization
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

Public Class AnyItemsToVisibilityInvertedConverter
    Implements IValueConverter

#Region "Methods: IValueConverter Members"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        'Validate
        Dim items As ICollection = TryCast(value, ICollection)
        ' Nothing or a value that is not an ICollection is treated as empty, so it yields Visible;
        ' a list of 3 items yields Collapsed.
        If items Is Nothing OrElse items.Count = 0 Then Return Visibility.Visible

        'Default
        Return Visibility.Collapsed
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' A visibility value cannot be turned back into a collection, so the bound source is left
        ' unchanged.
        Return Binding.DoNothing

    End Function

#End Region

End Class
