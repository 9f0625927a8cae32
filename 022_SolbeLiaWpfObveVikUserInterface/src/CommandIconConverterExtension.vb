' A markup extension that gives every XAML use a fresh ViewConverter with no filter, rather than a
' CommandIconConverter.
Imports System.Windows.Markup
Imports SolbeLia.Interfaces.Application

Public Class CommandIconConverterExtension
    Inherits MarkupExtension

    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object
        ' Unconditional, no dependency object checks
        Return New ViewConverter()
    End Function

End Class
