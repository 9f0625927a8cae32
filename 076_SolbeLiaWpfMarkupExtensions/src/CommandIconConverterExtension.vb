''' <summary>
''' Markup extension whose ProvideValue hands XAML a new ViewConverter with no filter on every call;
''' the constructor does nothing.
''' </summary>
Public Class CommandIconConverterExtension
    Inherits Global.System.Windows.Markup.MarkupExtension

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Overrides"

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return New ViewConverter()
    End Function

#End Region

End Class
