' Turns a presenter into a view by resolving an IViewFactory from the current Unity container and
' asking it for a view that matches the filter. Only Convert does any work; ConvertBack leaves the
' source untouched.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.EnterpriseLibrary
Imports Microsoft.Practices.Unity

Public Class ViewConverter
    Implements IValueConverter

#Region "Fields"

    ''' <summary>
    ''' Passed to CreateView on every conversion, so a changed Filter affects only later
    ''' conversions.
    ''' </summary>
    Private _filter As String

#End Region

#Region "Constructors"

    Public Sub New()
        ' Chains to the filter constructor with a Nothing filter.
        MyClass.New(Nothing)
    End Sub

    Public Sub New(ByVal filter As String)
        _filter = filter
    End Sub

#End Region

#Region "Properties"

    Public Property Filter() As String
        Get
            Return _filter
        End Get
        Set(ByVal value As String)
            _filter = value
        End Set
    End Property

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim presenter As IPresenter = TryCast(value, IPresenter)
        ' Any value that is not an IPresenter, including Nothing, gives Nothing.
        If presenter Is Nothing Then
            Return Nothing
        End If

        Dim viewFactoryType As Type = GetType(IViewFactory)
        Dim view As IView = Nothing
        ' Any exception from resolving the factory or creating the view is written to the trace and
        ' Nothing is returned.
        Try
            Dim viewFactory As IViewFactory = UnityContainerExtensions.Resolve(Of IViewFactory)(EnterpriseLibrary.Unity.CurrentContainer)
            If viewFactory Is Nothing Then
                ' A factory that resolves to Nothing gives Binding.DoNothing, which leaves the
                ' target unchanged, whereas an exception yields Nothing and so clears the target.
                Return Binding.DoNothing
            End If
            view = viewFactory.CreateView(presenter, _filter)
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
        Return view
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

End Class
