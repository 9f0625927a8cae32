''' <summary>
''' Markup extension that fills a property with a view chosen from the target element's DataContext.
''' Design mode covers a missing IProvideValueTarget service or a target that is not a
''' DependencyObject, and gives Nothing, as does a target that is neither a FrameworkElement nor a
''' FrameworkContentElement. Otherwise a ViewProxy is created for that element with Key, and the
''' property is bound to the proxy's Value. The proxy's DataContextChanged handler is then the only
''' place that creates views. Key defaults to an empty string, is passed unchanged as the view
''' factory filter, and can be given positionally or by name.
''' </summary>
<Global.System.Windows.Markup.MarkupExtensionReturnTypeAttribute(GetType(Object))> _
Public Class ViewExtension
    Inherits Global.System.Windows.Markup.MarkupExtension

#Region "Methods"

    ''' <summary>
    ''' Returns Nothing in the designer, so no factory or presenter is touched there. Elsewhere
    ''' the target gets a binding to a per-target ViewProxy, so the view is re-created whenever
    ''' the target's DataContext changes, with Key as the view filter.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        If IsInDesignMode(serviceProvider) Then
            Return Nothing
        End If
        Dim target As Object = GetTarget(serviceProvider)
        If target Is Nothing Then
            Return Nothing
        End If
        Dim viewProxy As New ViewProxy(target, _key)

        Dim binding As New Global.System.Windows.Data.Binding("Value")
        binding.Source = viewProxy
        Return binding.ProvideValue(serviceProvider)
    End Function

    Private Function GetTarget(ByVal serviceProvider As System.IServiceProvider) As Object
        Dim target = CType(serviceProvider.GetService(GetType(Global.System.Windows.Markup.IProvideValueTarget)), Global.System.Windows.Markup.IProvideValueTarget)

        If target Is Nothing Then
            Return Nothing
        End If

        Dim result As Object = TryCast(target.TargetObject, Global.System.Windows.FrameworkElement)
        If result Is Nothing Then
            result = TryCast(target.TargetObject, Global.System.Windows.FrameworkContentElement)
        End If
        Return result
    End Function

    Private Function IsInDesignMode(ByVal serviceProvider As System.IServiceProvider) As Boolean
        Dim target = CType(serviceProvider.GetService(GetType(Global.System.Windows.Markup.IProvideValueTarget)), Global.System.Windows.Markup.IProvideValueTarget)
        If target Is Nothing Then
            Return True
        End If
        Dim targetObject As Global.System.Windows.DependencyObject = TryCast(target.TargetObject, Global.System.Windows.DependencyObject)
        If targetObject Is Nothing Then
            Return True
        End If
        Return Global.System.ComponentModel.DesignerProperties.GetIsInDesignMode(targetObject)
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
        _key = String.Empty
    End Sub

    Public Sub New(ByVal key As String)
        _key = key
    End Sub

#End Region

#Region "Fields and Probs"

    Private _key As String

    <Global.System.Windows.Markup.ConstructorArgument("key")> _
    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

#End Region

End Class
