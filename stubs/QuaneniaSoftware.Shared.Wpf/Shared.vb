' Stands in for the parts of the QuaneniaSoftware Shared library for WPF that the AutomateWorks views name: the XAML
' namespace http://schemas.quaneniasoftware.com/winfx/xaml/shared with its ResourceBinding markup extension (a style or
' other resource looked up by key, as a dynamic resource) and the Watermark attached property of input controls, and the
' routed event arguments of a secure password change.
Imports System.Windows
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.quaneniasoftware.com/winfx/xaml/shared", "QuaneniaSoftware.Windows")>

Namespace QuaneniaSoftware.Windows

    ''' <summary>The resource with the given key, looked up where the element stands.</summary>
    <MarkupExtensionReturnType(GetType(Object))>
    Public Class ResourceBinding
        Inherits MarkupExtension

        Public Sub New()
        End Sub

        Public Sub New(resourceKey As Object)
            Me.ResourceKey = resourceKey
        End Sub

        <ConstructorArgument("resourceKey")>
        Public Property ResourceKey As Object

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return New DynamicResourceExtension(ResourceKey).ProvideValue(serviceProvider)
        End Function

    End Class

    ''' <summary>Attached properties of input controls.</summary>
    Public NotInheritable Class ControlAttachedProperties

        Private Sub New()
        End Sub

        ''' <summary>The hint an empty input control shows.</summary>
        Public Shared ReadOnly WatermarkProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("Watermark", GetType(Object), GetType(ControlAttachedProperties))

        Public Shared Function GetWatermark(element As DependencyObject) As Object
            Return element.GetValue(WatermarkProperty)
        End Function

        Public Shared Sub SetWatermark(element As DependencyObject, value As Object)
            element.SetValue(WatermarkProperty, value)
        End Sub

    End Class

    ''' <summary>The arguments of a password box's secure password change.</summary>
    Public Class SecureStringPropertyChangedRoutedEventArgs
        Inherits RoutedEventArgs
    End Class

End Namespace
