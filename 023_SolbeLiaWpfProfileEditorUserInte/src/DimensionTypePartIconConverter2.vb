' Turns a dimension part presenter into a new 16x16 icon element, chosen by its IconResourceKey,
' for one-way bindings only.
Imports System.Windows.Data
Imports SolbeLia.ProfileEditor

Public Class DimensionTypePartIconConverter2
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Implicit conversion from Object, so a value of another type throws InvalidCastException.
        Dim dimensionTypePart As DimensionTypePartPresenter = value
        If dimensionTypePart Is Nothing Then
            Return Nothing
        End If
        ' Unknown keys give Nothing, so the target gets no icon, and a new icon element is created
        ' on every call.
        Select Case dimensionTypePart.IconResourceKey
            Case "DimensionSelector"
                Return New Icons.DimensionLinkIcon16x16
            Case "DimensionText"
                Return New Icons.TextInputIcon16x16
            Case Else
                Return Nothing
        End Select
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
