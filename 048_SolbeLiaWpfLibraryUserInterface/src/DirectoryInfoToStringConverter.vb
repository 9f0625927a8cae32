' Shows a DirectoryInfo as its full path and turns edited text back into a DirectoryInfo.
Imports System.Globalization
Imports System.Windows.Data
Imports System.IO


Public Class DirectoryInfoToStringConverter
    Implements IValueConverter


    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Nothing and any object that is not a DirectoryInfo both display as empty text.
        If value Is Nothing Then
            Convert = String.Empty
        Else
            Dim di = TryCast(value, DirectoryInfo)

            If di Is Nothing Then
                Convert = String.Empty
            Else
                ' FullName is absolute, so a relative directory shows with the current working
                ' directory in front.
                Convert = di.FullName
            End If
        End If
    End Function

    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As CultureInfo) As Object _
    Implements IValueConverter.ConvertBack
        ' Empty text clears the source to Nothing instead of pointing at a directory.
        If value Is Nothing OrElse String.IsNullOrEmpty(value.ToString) Then
            ConvertBack = Nothing
        Else
            ConvertBack = New DirectoryInfo(value.ToString)
        End If
    End Function
End Class
