' Lets XAML obtain the shared UriConverter.Instance through markup-extension syntax.
Imports System.Windows.Markup

Public Class UriConverterExtension
    Inherits MarkupExtension

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return UriConverter.Instance
    End Function

End Class
