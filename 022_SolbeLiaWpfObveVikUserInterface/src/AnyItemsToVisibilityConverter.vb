' Maps a bound collection to a visibility value, showing the target element only while the
' collection holds at least one item.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class AnyItemsToVisibilityConverter
    Implements IValueConverter

    ''' <summary>
    ''' Nothing, or any value that is not an ICollection, counts as empty and collapses the element;
    ''' the count is read only when the binding itself updates.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        'Validate
        If Not TypeOf value Is ICollection OrElse CType(value, ICollection).Count = 0 Then Return Visibility.Collapsed

        'Default
        Return Visibility.Visible
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
