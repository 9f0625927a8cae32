' Gives a property of a XAML element a view built for that element's data context. It wraps the
' element in a ViewProxy and returns a binding to the proxy's Value, so the view updates whenever
' the proxy recomputes it. In the designer, or when no suitable target element is found, it yields
' Nothing.
Imports System.Windows
Imports System.Windows.Markup
Imports System.ComponentModel

<MarkupExtensionReturnType(GetType(Object))>
Public Class ViewExtension
    Inherits MarkupExtension

    Private _key As String

    Public Sub New()
        MyBase.New()
        _key = String.Empty
    End Sub

    Public Sub New(key As String)
        _key = key
    End Sub

    <ConstructorArgument("key")>
    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
        End Set
    End Property

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        If IsInDesignMode(serviceProvider) Then Return Nothing

        Dim target = GetTarget(serviceProvider)
        If target Is Nothing Then Return Nothing

        Dim proxy As New ViewProxy(target)

        Dim valueBinding As New System.Windows.Data.Binding("Value")
        valueBinding.Source = proxy

        ' Delegating to the binding's own ProvideValue lets WPF attach it to the target property
        ' just as a Binding written in XAML would be attached.
        Return valueBinding.ProvideValue(serviceProvider)
    End Function

    Private Function GetTarget(serviceProvider As IServiceProvider) As Object
        Dim provideValueTarget As IProvideValueTarget = serviceProvider.GetService(GetType(IProvideValueTarget))
        If provideValueTarget Is Nothing Then Return Nothing

        ' Only framework elements and framework content elements qualify, since these carry the
        ' DataContext that the proxy watches.
        Dim target As Object = TryCast(provideValueTarget.TargetObject, FrameworkElement)
        If target Is Nothing Then target = TryCast(provideValueTarget.TargetObject, FrameworkContentElement)

        Return target
    End Function

    Private Function IsInDesignMode(serviceProvider As IServiceProvider) As Boolean
        Dim provideValueTarget As IProvideValueTarget = serviceProvider.GetService(GetType(IProvideValueTarget))
        ' Missing target information is treated as design mode, so the extension returns Nothing
        ' instead of building a view.
        If provideValueTarget Is Nothing Then Return True

        Dim dependencyObject As DependencyObject = TryCast(provideValueTarget.TargetObject, DependencyObject)
        If dependencyObject Is Nothing Then Return True

        Return DesignerProperties.GetIsInDesignMode(dependencyObject)
    End Function
End Class
