Imports SolbeLia.Interfaces.Application
Imports SolbeLia.EnterpriseLibrary
Imports Microsoft.Practices.Unity
Imports System.Windows.Data
Imports System.Globalization

''' <summary>
''' Value converter that loads a view based upon the provided presenter.
''' </summary>
Public Class ViewConverter
    Implements IValueConverter

    'Default constructor
    Public Sub New()
        MyBase.New()
    End Sub

    'Constructor
    Public Sub New(filter As String)
        _filter = filter
    End Sub

    'Gets/sets the filter to apply. Filters can (for example) be defined to distinguish different chapters for creating generic views.
    Public Property Filter As String
        Get
            Return _filter
        End Get
        Set(value As String)
            _filter = value
        End Set
    End Property
    Private _filter As String

    'Convert
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Values that are not presenters, including Nothing, produce no view.
        Dim _presenter = TryCast(value, IPresenter)
        If (_presenter Is Nothing) Then
            Return Nothing
        End If

        Try
            ' The factory is resolved from the current container on every conversion, not cached.
            Dim viewFactory = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IViewFactory)()
            If viewFactory Is Nothing Then
                'Current implemented, should never happen
                Return Binding.DoNothing
            End If

            'Return the newly instanced view
            Return viewFactory.CreateView(_presenter, Filter)
        Catch ex As Exception
            ' Failures are only traced, and Nothing is returned. A view that cannot be created
            ' leaves the slot empty instead of breaking the binding.
            Trace.WriteLine(ex.ToString())
        End Try

        Return Nothing
    End Function

    'ConvertBack
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' One-way only, so a view is never turned back into a presenter.
        Return Binding.DoNothing
    End Function
End Class
