' ViewConverterExtension lets XAML create a ViewConverter with an optional filter string.
' ViewConverter turns a bound presenter into a view by resolving an IViewFactory from the current
' Unity container and calling CreateView with the presenter and that filter. Conversion works one
' way only.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

Public Class ViewConverterExtension
    Inherits MarkupExtension

    Public Sub New()
    End Sub

    Public Sub New(filter As String)
        _Filter = filter
    End Sub

    Dim _Filter As String

    <ConstructorArgument("filter")>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(value As String)
            _Filter = value
        End Set
    End Property

    ''' <summary>
    ''' Each markup use gets its own converter, carrying the filter given either as the constructor
    ''' argument or through the Filter property.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object
        ' Unconditional, no dependency object checks
        Return New ViewConverter(_Filter)
    End Function

End Class

Public Class ViewConverter
    Implements IValueConverter

    Sub New()
        MyBase.New()
    End Sub

    Sub New(filter As String)
        MyBase.New()
        _Filter = filter
    End Sub

    Dim _Filter As String = Nothing

    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(value As String)
            _Filter = value
        End Set
    End Property

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' Any value that is not an IPresenter, including Nothing, converts to Nothing, so the
        ' target shows no view.
        Dim presenter = TryCast(value, IPresenter)
        If presenter Is Nothing Then
            Return Nothing
        End If

        'convert presenter to view and return it
        Dim t As Type = GetType(IViewFactory)
        Dim view As IView = Nothing
        Try
            ' The factory is resolved on every conversion. If the container yields Nothing,
            ' Binding.DoNothing keeps the target's current value.
            Dim viewFactory = EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IViewFactory)
            If viewFactory Is Nothing Then
                Return Binding.DoNothing
            Else
                view = viewFactory.CreateView(presenter, _Filter)
            End If
        Catch ex As Exception
            ' A failure in resolving the factory or creating the view is logged at verbose level,
            ' and Nothing is returned instead of the exception being rethrown.
            EnterpriseLibrary.Logging.LogVerbose("View factory failed to convert view: " & vbCrLf & ex.ToString, Me.GetType.Name)
        End Try

        Return view

    End Function

    ''' <summary>
    ''' Views never convert back to presenters.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
