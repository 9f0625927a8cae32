' Holds the view for one element and rebuilds it from the element's DataContext. The constructor
' keeps the parent as a FrameworkElement or a FrameworkContentElement, whichever cast succeeds,
' and WithEvents hooks DataContextChanged on it. Each change resolves IViewFactory from the
' current Unity container and stores the created view in the Value dependency property that
' bindings observe. Value stays Nothing until the DataContext first changes after construction.
Imports System.Windows
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

Public Class ViewProxy
    Inherits DependencyObject

#Region "Constructors"

    Public Sub New(ByVal parent As Object, ByVal filter As String)
        _filter = filter
        _frameworkElement = TryCast(parent, FrameworkElement)
        _frameworkContentElement = TryCast(parent, FrameworkContentElement)
    End Sub

#End Region

#Region "Properties"
    Private WithEvents _frameworkElement As FrameworkElement
    Private WithEvents _frameworkContentElement As FrameworkContentElement
    Private _filter As String

    ''' <summary>
    ''' Registered with type IView, so only views can be stored here.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.[Register]("Value", GetType(IView), GetType(ViewProxy), New FrameworkPropertyMetadata())

    Public Property Value() As IView
        Get
            Return CType(GetValue(ValueProperty), IView)
        End Get
        Set(ByVal value As IView)
            SetValue(ValueProperty, value)
        End Set
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Every failure path clears Value: a caught InvalidOperationException or
    ''' ResolutionFailedException, a Nothing factory, or a DataContext that is not a presenter. A
    ''' view from an earlier context is therefore not kept; other exception types are not caught.
    ''' </summary>
    Private Sub DataContextChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs) Handles _frameworkElement.DataContextChanged, _frameworkContentElement.DataContextChanged
        Dim viewFactory As IViewFactory
        Try
            Dim viewFactoryType As Type = GetType(IViewFactory)
            viewFactory = UnityContainerExtensions.Resolve(Of IViewFactory)(EnterpriseLibrary.Unity.CurrentContainer)
        Catch ex As InvalidOperationException
            Value = Nothing
            Return
        Catch ex As ResolutionFailedException
            Value = Nothing
            Return
        End Try

        If viewFactory Is Nothing Then
            Value = Nothing
            Return
        End If

        Dim presenter As IPresenter = Nothing
        ' FrameworkElement and FrameworkContentElement are separate classes, so at most one of the
        ' two fields is set; with neither set, presenter stays Nothing.
        If _frameworkElement Is Nothing Then

            If _frameworkContentElement IsNot Nothing Then
                presenter = TryCast(_frameworkContentElement.DataContext, IPresenter)
            End If
        Else
            presenter = TryCast(_frameworkElement.DataContext, IPresenter)
        End If

        If presenter Is Nothing Then
            Value = Nothing
            Return
        End If

        ' Every DataContext change asks the factory for a new view, picked with the filter.
        Value = viewFactory.CreateView(presenter, _filter)
    End Sub

#End Region

End Class
