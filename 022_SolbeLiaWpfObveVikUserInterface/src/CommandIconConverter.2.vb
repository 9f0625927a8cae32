' Converter declared for ICommandPresenter to UIElement that returns Binding.DoNothing in both
' directions, which makes WPF leave the target value untouched.
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Windows.Data

<ValueConversion(GetType(ICommandPresenter),
                 GetType(UIElement))>
Friend Class CommandIconConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' No icon is built here, so the bound property keeps its current value.
        Return Binding.DoNothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
