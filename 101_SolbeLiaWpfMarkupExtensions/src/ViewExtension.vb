' Binds a target property to a view created from the target element's DataContext. ProvideValue
' finds the target element, wraps it in a ViewProxy, and returns a binding to the proxy's Value.
' ViewProxy handles the element's DataContextChanged event. On each change it resolves
' IViewFactory from the current Unity container and sets Value to a view built for the presenter,
' or to Nothing when there is no factory or presenter. Value is set only in that handler, so it
' stays Nothing until the DataContext changes after the proxy is created.
Imports System
Imports System.ComponentModel
Imports System.Resources
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Threading

Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity
<MarkupExtensionReturnType(GetType(Object))>
Public Class ViewExtension
    Inherits MarkupExtension

    Private _key As String

    Public Sub New()
        Me._key = String.Empty
    End Sub

    Public Sub New(key As String)
        Me._key = key
    End Sub

    <ConstructorArgument("key")> _
    Public Property Key() As String
        Get
            Return Me._key
        End Get
        Set(value As String)
            Me._key = value
        End Set
    End Property

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' In design mode no proxy or binding is created and the property gets Nothing.
        If IsInDesignMode(serviceProvider) Then
            Return Nothing
        End If

        Dim target As Object = GetTarget(serviceProvider)
        If target Is Nothing Then
            Return Nothing
        End If

        ' The proxy holds the target element and keeps the bound Value in step with its
        ' DataContext.
        Dim viewProxy As New ViewProxy(target)
        Dim binding As New Binding("Value")
        binding.Source = viewProxy
        Return binding.ProvideValue(serviceProvider)
    End Function

    Private Function GetTarget(serviceProvider As IServiceProvider) As Object
        Dim provideValueTarget As IProvideValueTarget = _
            DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If provideValueTarget Is Nothing Then
            Return Nothing
        End If

        ' FrameworkElement is tried first, then FrameworkContentElement; any other target yields
        ' Nothing.
        Dim target As Object = TryCast(provideValueTarget.TargetObject, FrameworkElement)
        If target Is Nothing Then
            target = TryCast(provideValueTarget.TargetObject, FrameworkContentElement)
        End If

        Return target
    End Function

    Private Function IsInDesignMode(serviceProvider As IServiceProvider) As Boolean
        Dim provideValueTarget As IProvideValueTarget = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)

        ' Avoid MS Visual Studio designer errors
        If provideValueTarget Is Nothing Then
            Return True
        End If

        ' Test for design time
        Dim dependencyObject As DependencyObject = TryCast(provideValueTarget.TargetObject, DependencyObject)
        If dependencyObject Is Nothing Then
            Return True
        End If

        Return DesignerProperties.GetIsInDesignMode(dependencyObject)
    End Function
End Class

Public Class ViewProxy
    Inherits DependencyObject

    ''' <summary>
    ''' Assigning these WithEvents fields hooks DataContextChanged; at most one of them is set,
    ''' since no object is both kinds of element.
    ''' </summary>
    Private WithEvents _frameworkElement As FrameworkElement
    Private WithEvents _frameworkContentElement As FrameworkContentElement

    ''' <summary>
    ''' Typed as IView with a default of Nothing.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(IView), GetType(ViewProxy), New FrameworkPropertyMetadata(Nothing))

    Public Sub New(parent As Object)
        Me._frameworkElement = TryCast(parent, FrameworkElement)
        Me._frameworkContentElement = TryCast(parent, FrameworkContentElement)
    End Sub

    Public Property Value() As IView
        Get
            Return DirectCast(GetValue(ValueProperty), IView)
        End Get
        Set(value As IView)
            SetValue(ValueProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Runs on every DataContext change and rebuilds the view, so a new presenter yields a new view
    ''' and a non-presenter context clears Value.
    ''' </summary>
    Private Sub DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles _frameworkElement.DataContextChanged, _frameworkContentElement.DataContextChanged

        Dim viewFactory As IViewFactory

        Dim viewFactoryType As Type = GetType(IViewFactory)
        ' Only InvalidOperationException and ResolutionFailedException are caught, so any other
        ' exception leaves this event handler.
        Try
            viewFactory = Unity.CurrentContainer.Resolve(Of IViewFactory)()
        Catch ex As InvalidOperationException
            Value = Nothing
            Return
        Catch ex As ResolutionFailedException
            Value = Nothing
            Return
        End Try

        If viewFactory Is Nothing Then
            Value = Nothing
        Else
            Dim presenter As IPresenter = Nothing

            ' Reads the DataContext from whichever element the proxy was built for.
            If _frameworkElement Is Nothing Then
                If _frameworkContentElement IsNot Nothing Then
                    presenter = TryCast(_frameworkContentElement.DataContext, IPresenter)
                End If
            Else
                presenter = TryCast(_frameworkElement.DataContext, IPresenter)
            End If

            If presenter Is Nothing Then
                Value = Nothing
            Else
                ' The factory's result is stored as is, including Nothing.
                Value = viewFactory.CreateView(presenter)
            End If
        End If
    End Sub

End Class
