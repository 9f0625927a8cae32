' Lets XAML use the converter inline; every use returns the one shared BooleanInverterConverter
' instead of a new object.
Imports System.Windows.Markup
Imports System.Windows.Data

<MarkupExtensionReturnType(GetType(IValueConverter))>
Friend Class BooleanInverterConverterExtension
    Inherits MarkupExtension

    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object
        Return BooleanInverterConverter.Instance
    End Function
End Class
