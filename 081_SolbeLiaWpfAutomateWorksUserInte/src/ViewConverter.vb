' Binding converter that turns a presenter into a view by calling the view factory from the
' current dependency container and passing along its optional filter string. It is one-way, so
' values sent back are ignored.
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

Public Class ViewConverter
    Implements IValueConverter

    Private _filter As String

    Public Sub New()
        _filter = Nothing
    End Sub

    Public Sub New(filter As String)
        MyBase.New()
        _filter = filter
    End Sub

    Public Property Filter As String
        Get
            Return _filter
        End Get
        Set(value As String)
            _filter = value
        End Set
    End Property

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim presenter As IPresenter = TryCast(value, IPresenter)
        ' A value that is not a presenter, Nothing included, produces Nothing, which clears the
        ' target.
        If presenter Is Nothing Then Return Nothing

        Dim serviceType As Type = GetType(IViewFactory)
        Dim view As IView = Nothing

        ' A factory that resolves to Nothing leaves the target unchanged through DoNothing. An
        ' exception during resolution or view creation is written to the trace output, and Nothing
        ' is returned.
        Try
            Dim viewFactory As IViewFactory = EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IViewFactory)()
            If viewFactory Is Nothing Then Return System.Windows.Data.Binding.DoNothing

            view = viewFactory.CreateView(presenter, _filter)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return view
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return System.Windows.Data.Binding.DoNothing
    End Function
End Class
