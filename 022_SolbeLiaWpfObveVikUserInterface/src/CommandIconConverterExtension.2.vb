Imports System.Windows.Markup

''' <summary>
''' Markup extension that provides a value converter.
''' </summary>
Public Class CommandIconConverterExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the provided icons for the commandpresenter
    ''' </summary>
    ''' <param name="serviceProvider">Is the current service service provider.</param>
    ''' <returns>Return the associated icon</returns>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' Each use gets a new ViewConverter without a filter, so the view is picked by the
        ' presenter alone.
        Return New ViewConverter()
    End Function
End Class
