' A value converter that declares a conversion from a command presenter to a UIElement. Convert
' and ConvertBack both return Binding.DoNothing, so a binding that uses it leaves its target's
' current value unchanged in either direction.
Imports System.Globalization
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application

<ValueConversion(GetType(ICommandPresenter), GetType(System.Windows.UIElement))>
Friend Class CommandIconConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Return Binding.DoNothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
