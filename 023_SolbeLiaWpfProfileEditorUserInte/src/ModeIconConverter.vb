' Turns a mode name into an icon element for binding; only the name ActivationIcon is recognised,
' and the reverse direction leaves the source unchanged.
Imports System.Windows.Data

''' <summary>
''' Converts a mode string to an image.
''' </summary>
Public Class ModeIconConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim modeName As String = TryCast(value, String)
        ' Null, empty and non-string values all give Nothing, as unknown names do below.
        If String.IsNullOrEmpty(modeName) Then Return Nothing
        Select Case modeName
            Case "ActivationIcon"
                ' A new element is created on every call.
                Return (New SolbeLia.Wpf.ProfileEditor.Icons.ActivationModeIcon)
        End Select
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
