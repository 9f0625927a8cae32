' WPF value converter that maps a DocumentPresenter to a newly created 16x16 icon chosen by its
' IconResourceKey.
Imports System.Windows.Data
Imports SolbeLia.ObveVik

Public Class DocumentPresenterIconConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The value must be a DocumentPresenter; any key other than the three listed gives
        ' Nothing, leaving the target without an icon.
        Select Case CType(value, DocumentPresenter).IconResourceKey
            Case "Part"
                ' A new icon object is created on every conversion, so no two bound elements share
                ' one.
                Return New Icons.PartIcon16x16
            Case "Assembly"
                Return New Icons.AssemblyIcon16x16
            Case "Drawing"
                Return New Icons.DrawingIcon16x16
            Case Else
                Return Nothing
        End Select

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' DoNothing leaves the source unchanged, so the binding works one way only.
        Return System.Windows.Data.Binding.DoNothing
    End Function
End Class
