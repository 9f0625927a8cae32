' Converts a bound value to True when it is not Nothing and to False when it is, so a binding can
' enable or show an element only while a value is present.
Imports System.Windows.Data
Imports System.Globalization

Public Class NullReferenceToBooleanConverter : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

        Return value IsNot Nothing

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        ' Returning Binding.DoNothing leaves the source untouched, so this conversion only works
        ' one way.
        Return Binding.DoNothing

    End Function

End Class
