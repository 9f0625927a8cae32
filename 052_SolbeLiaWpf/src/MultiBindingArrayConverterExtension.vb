Imports System.Windows.Markup

''' <summary>
''' Provides a markup extension for the multi value converter
''' </summary>
Public Class MultiBindingArrayConverterExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' A new converter per use lets XAML reference it inline without declaring a resource.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        Return New MultiBindingArrayConverter()
    End Function
End Class
