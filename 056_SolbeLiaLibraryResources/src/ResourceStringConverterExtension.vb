' Lets XAML create a ResourceStringConverter inline, copying Path onto a new converter each time
' ProvideValue runs; translation still depends on the converter's shared Strings being assigned.
Imports System
Imports System.Windows
Imports System.Windows.Markup
Imports SolbeLia.Library.Xml

<MarkupExtensionReturnType(GetType(ResourceStringConverter))> _
Public Class ResourceStringConverterExtension
    Inherits MarkupExtension
    Private _path As String
    Public Property Path() As String
        Get
            Return _path
        End Get
        Set(value As String)
            _path = value
        End Set
    End Property

    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object
        Return New ResourceStringConverter() With {.Path = Path}
    End Function

End Class
