' Keeps Value holding a view built for the presenter that sits in the DataContext of the element
' passed to the constructor. Each DataContext change on that element resolves an IViewFactory from
' the current Unity container and stores CreateView(presenter) in Value. When no factory can be
' obtained, or the DataContext is not an IPresenter, Value is reset to Nothing, so a stale view is
' not kept.
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Imports Microsoft.Practices.Unity

Imports SolbeLia.Interfaces.Application

Public Class ViewProxy
  Inherits DependencyObject

  Private WithEvents _frameworkElement As FrameworkElement
  Private WithEvents _frameworkContentElement As FrameworkContentElement

  Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(IView), GetType(ViewProxy), New FrameworkPropertyMetadata(Nothing))

  ''' <summary>
  ''' At most one cast succeeds because the two element types are unrelated. If neither does, no
  ''' event is hooked and Value stays Nothing.
  ''' </summary>
  Public Sub New(parent As Object)
    _frameworkElement = TryCast(parent, FrameworkElement)
    _frameworkContentElement = TryCast(parent, FrameworkContentElement)
  End Sub

  Public Property Value As IView
    Get
      Return CType(GetValue(ValueProperty), IView)
    End Get
    Set(value As IView)
      SetValue(ValueProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' The single handler serves both kinds of element, because WithEvents connects it to whichever
  ''' field is non-null.
  ''' </summary>
  Private Sub DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles _frameworkElement.DataContextChanged, _frameworkContentElement.DataContextChanged
    Dim vf As IViewFactory
    ' An InvalidOperationException or ResolutionFailedException while resolving clears Value
    ' instead of escaping the event handler.
    Try
      Dim vft = GetType(IViewFactory)
      vf = EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IViewFactory)()
    Catch ex As InvalidOperationException
      Value = Nothing
      Return
    Catch ex As ResolutionFailedException
      Value = Nothing
      Return
    End Try
    ' A factory that resolves to Nothing is handled the same way as a failed resolution.
    If vf Is Nothing Then
      Value = Nothing
      Return
    End If

    Dim parentContent As IPresenter = Nothing
    ' The DataContext is read from the element itself rather than from e, and a FrameworkElement
    ' takes precedence.
    If _frameworkElement Is Nothing Then
      If _frameworkContentElement IsNot Nothing Then
        parentContent = TryCast(_frameworkContentElement.DataContext, IPresenter)
      End If
    Else
      parentContent = TryCast(_frameworkElement.DataContext, IPresenter)
    End If

    If parentContent Is Nothing Then
      Value = Nothing
    Else
      Value = vf.CreateView(parentContent)
    End If
  End Sub

End Class
