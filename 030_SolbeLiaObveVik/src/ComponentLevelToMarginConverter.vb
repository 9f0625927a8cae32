' Turns an integer nesting level into a left-only Thickness for a WPF binding by scaling it with
' Multiplier, and turns a Thickness back into an Integer taken from its Left value.
Imports System.Windows
Imports System.Windows.Data

<ValueConversion(GetType(Integer), GetType(Thickness))>
Public Class ComponentLevelToMarginConverter
    Implements IValueConverter

    Private _multiplier As Double

    Public Property Multiplier As Double
        Get
            Return _multiplier
        End Get
        Set(value As Double)
            _multiplier = value
        End Set
    End Property
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' With Multiplier 20, level 3 gives a left margin of 60; an unset Multiplier stays 0, so
        ' every level gets zero margin.
        Return New Thickness(CType(value, Double) * _multiplier, 0, 0, 0)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim margin As Thickness = CType(value, Thickness)
        Return CInt(margin.Left)
    End Function
End Class
