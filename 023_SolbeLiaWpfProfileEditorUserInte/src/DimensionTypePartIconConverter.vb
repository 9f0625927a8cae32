' Turns a part presenter's icon key into a new 16x16 icon control; other keys and Nothing give no
' icon, and converting back does nothing.
Imports System.Globalization
Imports SolbeLia.ProfileEditor
Imports System.Windows.Data
Imports SolbeLia.Wpf.ProfileEditor.Icons

Public Class DimensionTypePartIconConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' DirectCast throws for a non-null value of another type, so only Nothing reaches the
        ' check below.
        Dim _Presenter = DirectCast(value, DimensionTypePartPresenter)

        If _Presenter Is Nothing Then
            Return Nothing
        Else
            ' Each call builds a fresh icon instance; for example, key "DimensionText" yields a
            ' TextInputIcon16x16.
            Select Case _Presenter.IconResourceKey
                Case "DimensionSelector"
                    Return New DimensionLinkIcon16x16
                Case "DimensionText"
                    Return New TextInputIcon16x16
                Case Else
                    Return Nothing
            End Select
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Binding.DoNothing leaves the source value untouched if the binding runs two-way.
        Return Binding.DoNothing
    End Function
End Class
