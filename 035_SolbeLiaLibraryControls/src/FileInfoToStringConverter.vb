Imports System.Globalization
Imports System.IO
Imports System.Windows.Data

''' <summary>
''' Shows a FileInfo as its full path and turns edited text back into a FileInfo.
''' </summary>
Public Class FileInfoToStringConverter
    Implements IValueConverter

#Region "IValueConverter implementation"
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
      As Object Implements System.Windows.Data.IValueConverter.Convert

        ' Null and any value that is not a FileInfo both show as an empty string, so the
        ' target never receives null.
        If value Is Nothing Then
            Return String.Empty
        End If
        Dim fi As FileInfo = TryCast(value, FileInfo)
        If fi Is Nothing Then
            Return String.Empty
        End If
        Return fi.FullName
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
      As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        If value Is Nothing OrElse value.ToString().Length = 0 Then
            Return Nothing
        End If
        ' Built from whatever text is entered; the file does not have to exist. Text that can't be
        ' a path gives no value, and the source keeps its file.
        Try
            Return New FileInfo(value.ToString())
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
            Return System.Windows.DependencyProperty.UnsetValue
        End Try

    End Function
#End Region
End Class
