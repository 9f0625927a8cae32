' Shows a FileInfo as its full path and turns edited text back into a FileInfo, leaving the source
' unchanged when the text is not a usable path.
Imports System.Globalization
Imports System.Windows.Data
Imports System.IO


Public Class FileInfoToStringConverter
    Implements IValueConverter


    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Nothing and values that are not a FileInfo both display as empty text, so the box shows
        ' either a path or nothing.
        If value Is Nothing Then
            Convert = String.Empty
        Else
            Dim fi = TryCast(value, FileInfo)

            If fi Is Nothing Then
                Convert = String.Empty
            Else
                Convert = fi.FullName
            End If
        End If
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As CultureInfo) As Object _
    Implements IValueConverter.ConvertBack
        ' Clearing the text sets the source to Nothing.
        If value Is Nothing OrElse String.IsNullOrEmpty(value.ToString) Then
            ConvertBack = Nothing
        Else
            ' The text is only wrapped; the file is not checked for existence. Text that can't be a
            ' path gives no value, and the source keeps its file.
            Try
                ConvertBack = New FileInfo(value.ToString)
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
                ConvertBack = System.Windows.DependencyProperty.UnsetValue
            End Try
        End If
    End Function
End Class
