' Hands XAML a new ViewConverter that carries this extension's Filter. The ConstructorArgument
' attribute ties Filter to the positional constructor argument.
Imports System.Windows.Markup

Public Class ViewConverterExtension
    Inherits MarkupExtension

    Private _filter As String

    Sub New()
        MyBase.New()
    End Sub

    Sub New(filter As String)
        _filter = filter
    End Sub

    <ConstructorArgument("filter")>
    Public Property Filter() As String
        Get
            Return _filter
        End Get
        Set(value As String)
            _filter = value
        End Set
    End Property

    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object
        Return New ViewConverter(_filter)
    End Function
End Class
