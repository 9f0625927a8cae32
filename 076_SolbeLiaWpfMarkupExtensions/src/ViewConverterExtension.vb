''' <summary>
''' Markup extension that gives XAML a new ViewConverter carrying Filter. Filter can be set
''' positionally through the constructor or as a named property, which ConstructorArgument ties
''' together. Each ProvideValue call builds a separate converter, so later Filter changes do not
''' reach converters already handed out.
''' </summary>
Public Class ViewConverterExtension
    Inherits Global.System.Windows.Markup.MarkupExtension

#Region "Overrides"

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return New ViewConverter(_filter)
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal filter As String)
        _filter = filter
    End Sub

#End Region

#Region "Fields and Probs"

    Private _filter As String
    <Global.System.Windows.Markup.ConstructorArgument("filter")> _
    Public Property Filter() As String
        Get
            Return _filter
        End Get
        Set(ByVal value As String)
            _filter = value
        End Set
    End Property

#End Region

End Class
