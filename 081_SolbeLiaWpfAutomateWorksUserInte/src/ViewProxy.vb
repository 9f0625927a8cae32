' Holds the view for one element's data context in its Value dependency property, which
' ViewExtension binds to. It listens for DataContextChanged on whichever of the two framework
' element kinds it was given. On each change it asks the view factory from the current dependency
' container to build a view for the new presenter.
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

Public Class ViewProxy
    Inherits DependencyObject

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(IView), GetType(ViewProxy), New FrameworkPropertyMetadata())

    Private WithEvents _frameworkElement As FrameworkElement
    Private WithEvents _frameworkContentElement As FrameworkContentElement

    ''' <summary>
    ''' A parent that is neither kind leaves both fields Nothing. No handler is then attached, and
    ''' Value is never set.
    ''' </summary>
    Public Sub New(parent As Object)
        _frameworkElement = TryCast(parent, FrameworkElement)
        _frameworkContentElement = TryCast(parent, FrameworkContentElement)
    End Sub

    Public Property Value() As IView
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As IView)
            SetValue(ValueProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Value is computed only when the data context changes, so a data context that was already set
    ''' before the proxy was created produces no view until it changes again. Value becomes Nothing
    ''' when the factory cannot be resolved or when the new data context is not a presenter.
    ''' Resolution exceptions of any other type propagate to the caller.
    ''' </summary>
    Private Sub DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles _frameworkElement.DataContextChanged, _frameworkContentElement.DataContextChanged
        Dim viewFactory As IViewFactory

        Try
            Dim serviceType As Type = GetType(IViewFactory)
            viewFactory = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IViewFactory)()
        Catch ex As InvalidOperationException
            Value = Nothing '<-- Can't even get the view factory resolved
            Return
        Catch ex As ResolutionFailedException
            Value = Nothing '<-- Can't even get the view factory resolved
            Return
        End Try

        If viewFactory Is Nothing Then
            Value = Nothing '<-- Can't even get the view factory resolved
            Return
        End If

        Dim sourcePresenter As IPresenter = Nothing

        If _frameworkElement Is Nothing Then
            If _frameworkContentElement IsNot Nothing Then
                sourcePresenter = TryCast(_frameworkContentElement.DataContext, IPresenter)
            End If
        Else
            sourcePresenter = TryCast(_frameworkElement.DataContext, IPresenter)
        End If

        If sourcePresenter Is Nothing Then
            Value = Nothing '<-- Can't find a source presenter for a view
            Return
        End If

        Value = viewFactory.CreateView(sourcePresenter)
    End Sub
End Class
