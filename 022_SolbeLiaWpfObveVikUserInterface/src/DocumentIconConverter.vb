' Turns a document category name into a small icon object for display; the back direction leaves
' the source untouched.
Imports SolbeLia.Wpf.Icons
Imports System.Globalization
Imports System.Windows.Data

Public Class DocumentIconConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        Dim icon As String = TryCast(value, String)
        If String.IsNullOrEmpty(icon) Then Return Nothing
        ' Only the names Parts, Assemblies and Drawings map to icons; any other text, Nothing or a
        ' non-string gives Nothing, so no icon shows.
        Select Case icon
            Case "Parts"
                ' A new icon is built on every call, so no icon object is shared between bindings.
                Return New PartIcon16x16()
            Case "Assemblies"
                Return New AssemblyIcon16x16()
            Case "Drawings"
                Return New DrawingIcon16x16()
        End Select

        Return Nothing

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack

        Return Binding.DoNothing

    End Function

End Class
