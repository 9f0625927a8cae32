' Two-way boolean negation for WPF bindings: each direction returns the opposite of the incoming
' value, so a True source shows as False and an edited False flows back as True. The markup
' extension lets XAML create a new converter inline instead of declaring a resource.
Imports System.Text
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Public Class BooleanInverterConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' CBool(Nothing) yields False, so a null source converts to True.
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class
Public Class BooleanInverterConverterExtension
    Inherits MarkupExtension

    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        Return New BooleanInverterConverter()
    End Function
End Class
