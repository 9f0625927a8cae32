' A markup extension that, at run time, wraps the element it is applied to in a ViewProxy. It
' returns a binding to that proxy's Value property, so the target property follows Value. In
' design mode, or when the target is neither a FrameworkElement nor a FrameworkContentElement, it
' returns Nothing. ProvideValue does not read Key.
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

<MarkupExtensionReturnType(GetType(Object))>
Public Class ViewExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Creates a new view markup extension.
    ''' </summary>

    Public Sub New()
        _Key = String.Empty
    End Sub

    ''' <summary>
    ''' Creates a new view markup extension with the given key.
    ''' </summary>
    ''' <param name="key">The key.</param>

    Public Sub New(ByVal key As String)
        _Key = key
    End Sub

    Dim _Key As String = String.Empty
    ''' <summary>
    ''' Gets or sets the key.
    ''' </summary>

    <ConstructorArgument("key")>
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the IProvideValueTarget service or a DependencyObject target is missing,
    ''' so ProvideValue also returns Nothing in those cases.
    ''' </summary>
    Private Function IsInDesignMode(ByVal serviceProvider As IServiceProvider) As Boolean

        Dim service As IProvideValueTarget = _
                DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), _
                             IProvideValueTarget)

        If service Is Nothing Then
            Return True
        End If

        Dim targetDependencyObject As DependencyObject = TryCast(service.TargetObject, DependencyObject)
        If targetDependencyObject Is Nothing Then
            Return True
        End If

        Return DesignerProperties.GetIsInDesignMode(targetDependencyObject)

    End Function

    ''' <summary>
    ''' Accepts either element kind. Any other target, or a missing service, gives Nothing.
    ''' </summary>
    Private Function GetTarget(serviceProvider As IServiceProvider) As Object

        Dim service As IProvideValueTarget = _
              DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), _
                           IProvideValueTarget)

        If service Is Nothing Then
            Return Nothing
        End If

        Dim target As Object = TryCast(service.TargetObject, FrameworkElement)
        If target Is Nothing Then
            target = TryCast(service.TargetObject, FrameworkContentElement)
        End If
        Return target

    End Function

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object

        If IsInDesignMode(serviceProvider) Then
            Return Nothing
        End If


        Dim target As Object = GetTarget(serviceProvider)
        If target Is Nothing Then
            Return Nothing
        End If

        ' A new proxy is made for each use, holding the target element.
        Dim view = New ViewProxy(target)


        ' Build the standard binding
        Dim valueBinding As New Binding("Value")
        ' Binding.ProvideValue turns this binding into the value assigned to the target property.
        valueBinding.Source = view

        ' Return the corresponding value when the binding is applied
        Return valueBinding.ProvideValue(serviceProvider)

    End Function

End Class
