' These WPF markup extensions turn a translation key into a bindable string and turn a bound
' presenter into a view. TranslateExtension takes an explicit key or builds one from the target
' element's name, type and property, plus the nearest ancestor's RootPath. It wraps that key in a
' TranslateHelper and returns either the helper's current text or a Binding to the helper's Value.
' TranslateHelper finds an ITranslationProvider through the IPresenter in its target's DataContext
' and recomputes Value whenever that DataContext changes. ViewConverterExtension hands out a
' ViewConverter, which calls CreateView on an IPresenter with or without the configured filter.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports SolbeLia.Interfaces.Application

Public Class Class1
End Class

#Region "Translate"

Public Class TranslateExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Starts empty, so a bare {Translate} with no key makes ProvideValue derive the key from where
    ''' the extension is used.
    ''' </summary>
    Private _key As String = String.Empty

    Public Sub New()

    End Sub

    Public Sub New(ByVal key As String)
        _key = key
    End Sub

    <ConstructorArgument("key")>
    Public Property Key As String
        Get
            Return _key
        End Get
        Set
            _key = Value
        End Set
    End Property

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Dim theKey As String = Key

        If String.IsNullOrEmpty(theKey) Then
            theKey = ResolveKey(serviceProvider)
        End If

        ' ResolveKey returns Nothing when there is no IProvideValueTarget service, and an empty
        ' string when the target has neither a name nor a recognised property, so either case ends
        ' here.
        If String.IsNullOrEmpty(theKey) Then
            Throw New ArgumentException("Key not specified or invalid key.")
        End If

        Dim targetObject = ResolveTargetObject(serviceProvider)
        Dim helper = New TranslateHelper(targetObject, theKey)

        ' In design mode (or without a dependency-object target) a fixed string snapshot is
        ' returned; otherwise the Binding lets later changes to helper.Value, such as after a
        ' DataContext change, reach the target.
        If IsInDesignMode(serviceProvider) Then
            Return helper.Value
        Else
            Dim result = New Binding("Value") With {.Source = helper}
            Return result.ProvideValue(serviceProvider)
        End If

    End Function

    ''' <summary>
    ''' Returns True both when the provider has no IProvideValueTarget and when the target is not a
    ''' DependencyObject, so those cases get a plain string instead of a binding.
    ''' </summary>
    Private Function IsInDesignMode(ByVal serviceProvider As System.IServiceProvider) As Boolean
        Dim service = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If service Is Nothing Then
            Return True
        End If

        Dim dependencyobject = TryCast(service.TargetObject, System.Windows.DependencyObject)

        If dependencyobject Is Nothing Then
            Return True
        End If

        Return DesignerProperties.GetIsInDesignMode(dependencyobject)
    End Function

    Private Function ResolveTargetObject(ByVal serviceProvider As System.IServiceProvider) As FrameworkElement
        Dim service = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If service Is Nothing Then
            Return Nothing
        End If

        Return TryCast(service.TargetObject, FrameworkElement)

    End Function

    Private Function ResolveKey(ByVal serviceProvider As System.IServiceProvider) As String

        Dim propertyString As String = Nothing

        IsInDesignMode(serviceProvider)

        Dim service = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If service Is Nothing Then
            Return Nothing
        End If
        Dim currentObject = TryCast(service.TargetObject, System.Windows.FrameworkElement)

        ' Takes the name of the property being set, accepting a DependencyProperty, a PropertyInfo
        ' or a PropertyDescriptor; the first and last checks compare exact types.
        If service.TargetProperty IsNot Nothing Then
            If service.TargetProperty.[GetType]().Equals(GetType(DependencyProperty)) Then
                propertyString = ((DirectCast(service.TargetProperty, DependencyProperty)).Name)
            ElseIf TypeOf service.TargetProperty Is Reflection.PropertyInfo Then
                propertyString = (DirectCast(service.TargetProperty, Reflection.PropertyInfo)).Name
            ElseIf service.TargetProperty.[GetType]().Equals(GetType(ComponentModel.PropertyDescriptor)) Then
                propertyString = (DirectCast(service.TargetProperty, System.ComponentModel.PropertyDescriptor)).Name
            End If

        End If

        Dim sb = New Text.StringBuilder()
        Dim resolvedObject = currentObject

        ' Builds Name+Type+"."+Property, leaving out the type when the name already contains it;
        ' for a Button named "okButton" on Content: "Content", ".Content", then
        ' "okButton.Content", while a Button named "ok" also gives "okButton.Content".
        If String.IsNullOrEmpty(_key) Then
            If Not String.IsNullOrEmpty(propertyString) Then
                sb.Insert(0, propertyString)
            End If

            If resolvedObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(resolvedObject.Name) Then
                sb.Insert(0, ".")
            End If

            If resolvedObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(resolvedObject.Name) Then
                If Not resolvedObject.Name.Contains(resolvedObject.[GetType]().Name) Then
                    sb.Insert(0, resolvedObject.[GetType]().Name)
                End If
                sb.Insert(0, resolvedObject.Name)
            End If
        Else
            sb.Insert(0, _key)
        End If

        ' Walks up the logical Parent chain, starting with the target itself, until an element
        ' carries a RootPath, and prefixes that path with a dot unless it already ends in one;
        ' without any RootPath the key has no prefix.
        Do While resolvedObject IsNot Nothing

            Dim rootPath = TranslateHelper.GetRootPath(resolvedObject)

            If Not String.IsNullOrEmpty(rootPath) Then
                If Not rootPath.EndsWith(".") Then
                    sb.Insert(0, ".")
                End If
                sb.Insert(0, rootPath)
                Exit Do
            Else

                resolvedObject = TryCast(resolvedObject.Parent, FrameworkElement)

                ' In derived-key mode every named ancestor reached is also prefixed, including the
                ' one holding the RootPath: a Window "login" with RootPath "Dialogs" gives
                ' "Dialogs.loginWindow.okButton.Content".
                If String.IsNullOrEmpty(_key) AndAlso resolvedObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(resolvedObject.Name) Then
                    sb.Insert(0, ".")
                    If Not resolvedObject.Name.Contains(resolvedObject.[GetType]().Name) Then
                        sb.Insert(0, resolvedObject.[GetType]().Name)
                    End If
                    sb.Insert(0, resolvedObject.Name)
                End If

            End If

        Loop
        Return sb.ToString()

    End Function
End Class


''' <summary>
''' Derives from DependencyObject so Value is a dependency property that a Binding can watch.
''' </summary>
Public Class TranslateHelper
    Inherits DependencyObject

    ''' <summary>
    ''' Declared WithEvents so the DataContextChanged handler below follows the target.
    ''' </summary>
    Private WithEvents _targetObject As FrameworkElement
    Private _key As String

    ''' <summary>
    ''' With no target set, UpdateValue returns at once and Value stays Nothing.
    ''' </summary>
    Public Sub New()
        Me.UpdateValue()
    End Sub

    Friend Sub New(ByVal targetObject As FrameworkElement, ByVal key As String)
        _targetObject = targetObject
        _key = key
        UpdateValue()
    End Sub
    ''' <summary>
    ''' The metadata has no Inherits option, so the value sits only on the element it is set on,
    ''' which is why ResolveKey walks parents itself.
    ''' </summary>
    Public Shared ReadOnly RootPathProperty As DependencyProperty = DependencyProperty.RegisterAttached("RootPath", GetType(String), GetType(TranslateHelper), New FrameworkPropertyMetadata(Nothing))
    Public Shared Function GetRootPath(ByVal element As System.Windows.UIElement) As String
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CStr(element.GetValue(RootPathProperty))
    End Function

    Public Shared Sub SetRootPath(ByVal element As System.Windows.UIElement, ByVal value As String)

        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(RootPathProperty, value)

    End Sub

    Public ReadOnly Property TargetObject As FrameworkElement
        Get
            Return _targetObject
        End Get
    End Property

    Public Property Key As String
        Get
            Return _key
        End Get
        Set
            _key = Value
            UpdateValue()
        End Set
    End Property

    ''' <summary>
    ''' Keeps the last two dot-separated parts as fallback text:
    ''' "Dialogs.loginWindow.okButton.Content" becomes "okButton.Content"; a key without dots is
    ''' returned whole.
    ''' </summary>
    Private ReadOnly Property ShortKey As String
        Get
            If Not _key.Contains(".") Then Return Me._key

            Dim parts = Key.Split("."c)
            Dim count = parts.Count - 1
            Return String.Format("{0}.{1}", parts(count - 1), parts(count))
        End Get
    End Property

    Public Property Value As String
        Get
            Return CStr(Me.GetValue(ValueProperty))
        End Get
        Set
            Me.SetValue(ValueProperty, Value)
        End Set
    End Property

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(TranslateHelper), New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Value is changed only when there is a target whose DataContext is an IPresenter; otherwise
    ''' it keeps its previous content.
    ''' </summary>
    Private Sub UpdateValue()

        If _targetObject Is Nothing Then Return

        Dim presenter = TryCast(_targetObject.DataContext, SolbeLia.Interfaces.Application.IPresenter)

        If presenter IsNot Nothing Then
            Dim service = presenter.ServiceContainer.GetService(Of ITranslationProvider)()
            Dim text As String
            ' Without a provider, or in the designer, the short key is shown so the text still
            ' shows where it belongs.
            If Me.IsInDesignMode Or service Is Nothing Then
                text = ShortKey
            Else
                text = service.Translate(_key)
                If String.IsNullOrEmpty(text) Then
                    text = ShortKey

                ElseIf text.StartsWith("&") Then
                    text = "_" & text.Substring(1)
                End If

            End If

            Me.Value = text
        End If


    End Sub

    Private ReadOnly Property IsInDesignMode As Boolean
        Get
            Return DesignerProperties.GetIsInDesignMode(_targetObject)
        End Get
    End Property

    ''' <summary>
    ''' Lets a presenter assigned after the extension ran, or a replaced presenter, update the bound
    ''' text.
    ''' </summary>
    Private Sub _targetObject_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles _targetObject.DataContextChanged
        UpdateValue()
    End Sub
End Class


#End Region


#Region "View"


Public Class ViewConverterExtension
    Inherits MarkupExtension

    Private _filter As String

    Public Sub New()

    End Sub

    Public Sub New(ByVal filter As String)
        _filter = filter
    End Sub

    <ConstructorArgument("filter")>
    Public Property Filter As String
        Get
            Return _filter
        End Get
        Set
            _filter = Value
        End Set
    End Property

    ''' <summary>
    ''' Each use in markup gets its own converter that carries this extension's filter.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return New ViewConverter(_filter)
    End Function

End Class

Public Class ViewConverter
    Implements IValueConverter

    Private ReadOnly _filter As String

    Friend Sub New(ByVal filter As String)
        _filter = filter
    End Sub

    Public ReadOnly Property Filter As String
        Get
            Return _filter
        End Get
    End Property

    ''' <summary>
    ''' Anything that is not an IPresenter, including Nothing, converts to Nothing.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim presenter = TryCast(value, IPresenter)
        If presenter Is Nothing Then
            Return Nothing
        End If


        ' Only a Nothing filter calls the parameterless overload; an empty string is still passed
        ' as a filter.
        If _filter Is Nothing Then
            Return presenter.CreateView()
        Else
            Return presenter.CreateView(_filter)
        End If

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' The converter works one way only; Binding.DoNothing leaves the source untouched on
        ' write-back.
        Return Binding.DoNothing
    End Function
End Class


#End Region
