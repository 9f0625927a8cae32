' Markup extension that, outside design mode, binds the target property to the Value property of a
' ViewProxy built around the element being set. ProvideValue first checks design mode and then
' looks up the target element through IProvideValueTarget. If either check fails, it returns
' Nothing.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' Represents the view extension
''' </summary>
<MarkupExtensionReturnType(GetType(Object))>
Public Class ViewExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(key As String)
        _key = key
    End Sub

    ''' <summary>
    ''' Gets/sets the key
    ''' </summary>
    <ConstructorArgument("key")>
    Public Property Key As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
        End Set
    End Property
    Private _key As String = String.Empty

    ''' <summary>
    ''' ProvideValue
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' In design mode, or when there is no usable target, the result is Nothing instead of a
        ' binding, so the property gets no value from this extension.
        If IsInDesignMode(serviceProvider) Then
            Return Nothing
        Else
            Dim targetObject = GetTarget(serviceProvider)
            If targetObject Is Nothing Then
                Return Nothing
            Else
                ' A new ViewProxy is built each time the extension is used, wrapping the element
                ' whose property is being set.
                Dim t = New ViewProxy(targetObject)

                Dim binding = New Binding("Value")
                binding.Source = t
                ' Passing the same service provider to Binding.ProvideValue lets WPF attach the
                ' binding to the target property instead of assigning the Binding object itself.
                Return binding.ProvideValue(serviceProvider)
            End If

        End If
    End Function

    ''' <summary>
    ''' GetTarget
    ''' </summary>
    Private Function GetTarget(ByVal serviceProvider As IServiceProvider) As Object
        Dim elementProvider = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If elementProvider Is Nothing Then
            Return Nothing
        End If
        ' FrameworkElement is tried first and FrameworkContentElement, such as a Run, second; any
        ' other DependencyObject yields Nothing.
        Dim targetObject As Object = TryCast(elementProvider.TargetObject, FrameworkElement)
        If targetObject Is Nothing Then
            targetObject = TryCast(elementProvider.TargetObject, FrameworkContentElement)
        End If
        Return targetObject
    End Function

    ''' <summary>
    ''' IsInDesignMode
    ''' </summary>
    Private Function IsInDesignMode(serviceProvider As IServiceProvider) As Boolean
        '' Many controls behave differently "at design time" so its important
        '' to know whether you are in design mode or not...
        Dim targetProvider = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)

        ' A missing target provider, or a target that is not a DependencyObject, is treated as
        ' design mode.
        If (targetProvider Is Nothing) Then
            Return True
        End If

        Dim targetObject = TryCast(targetProvider.TargetObject, DependencyObject)

        If (targetObject Is Nothing) Then
            Return True
        End If

        Return DesignerProperties.GetIsInDesignMode(targetObject)
    End Function

End Class
