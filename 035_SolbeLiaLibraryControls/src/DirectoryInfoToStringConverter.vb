' Converts between a DirectoryInfo and its full path text for two-way data binding.
Imports System.Globalization
Imports System.IO
Imports System.Windows.Data

Public Class DirectoryInfoToStringConverter
    Implements IValueConverter

#Region "IValueConverter implementation"
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
      As Object Implements System.Windows.Data.IValueConverter.Convert

        ' Nothing and any value that isn't a DirectoryInfo both display as empty text.
        If value Is Nothing Then
            Return String.Empty
        End If
        Dim dirInfo As DirectoryInfo = TryCast(value, DirectoryInfo)
        If dirInfo Is Nothing Then
            Return String.Empty
        End If
        Return dirInfo.FullName
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
      As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        ' Empty text yields Nothing; any other text becomes a DirectoryInfo, which need not name
        ' an existing directory.
        If value Is Nothing OrElse value.ToString().Length = 0 Then
            Return Nothing
        End If
        Return New DirectoryInfo(value.ToString())
    End Function
#End Region
End Class
