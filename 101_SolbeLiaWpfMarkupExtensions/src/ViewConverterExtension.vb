' Supplies, through a markup extension, one shared value converter that turns a bound presenter
' into a view. Convert resolves IViewFactory from the current Unity container and asks it to
' create the view. Non-presenter values and a missing factory give Binding.DoNothing; failures are
' traced and give Nothing. ConvertBack never writes anything back.
Imports System
Imports System.Globalization
Imports System.Text
Imports System.Windows.Data

Imports System.Diagnostics
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity
Public Class ViewConverterExtension
    Inherits System.Windows.Markup.MarkupExtension

    Public Sub New()
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object

        ' Every use of the extension returns the same converter instance.
        Return ViewConverter.Instance
    End Function
End Class

Public Class ViewConverter
    Implements IValueConverter


    Private Shared _instance As New ViewConverter()

    ''' <summary>
    ''' The constructor is private, so Instance is the only instance.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As ViewConverter
        Get
            Return _instance
        End Get
    End Property

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim target As IPresenter = TryCast(value, IPresenter)

        If target Is Nothing Then
            ' DoNothing tells the binding to leave the target value unchanged.
            Return System.Windows.Data.Binding.DoNothing
        End If
        Dim view As IView
        Dim viewFactoryType As Type = GetType(IViewFactory)

        view = Nothing
        Try
            Dim viewFactory As IViewFactory
            viewFactory = Unity.CurrentContainer.Resolve(Of IViewFactory)()
            If viewFactory Is Nothing Then
                Return System.Windows.Data.Binding.DoNothing
            End If
            view = viewFactory.CreateView(target)

        Catch ex As Exception
            'IViewFactory not found, probably it is not registered.
            Trace.WriteLine(ex.ToString())
        End Try
        ' Still Nothing if resolving the factory or CreateView threw.
        Return view
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return System.Windows.Data.Binding.DoNothing
    End Function
End Class
