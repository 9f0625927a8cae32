' Reports whether a bound SearchListMode equals one configured mode or, optionally, a second one,
' and returns the configured TrueResult or FalseResult.
Imports SolbeLia.ObveVik
Imports System.Windows
Imports System.Windows.Data

Public Class ModeToBooleanConverter
    Implements IValueConverter

#Region " Properties "

    Public Property Match As SearchListMode

    Public Property HasMatch2 As Boolean = False
    Public Property Match2 As SearchListMode

    Public Property TrueResult As Boolean
    Public Property FalseResult As Boolean

#End Region

#Region " Methods "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The value is converted to Integer first and then to SearchListMode. Match2 is tested
        ' only when HasMatch2 is True: with HasMatch2 False, a value equal to Match2 but not to
        ' Match gives FalseResult.
        Dim _Mode = CType(CType(value, Integer), SearchListMode)

        If _Mode = Match Then
            Return Me.TrueResult
        ElseIf (Me.HasMatch2) AndAlso _Mode = Match2 Then
            Return Me.TrueResult
        Else
            Return Me.FalseResult
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

End Class
