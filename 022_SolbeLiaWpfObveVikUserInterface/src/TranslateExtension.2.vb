Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' Markup extension that translates given the <see cref="Key"/> is value.
''' </summary>
Public Class TranslateExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Attached root path. Key resolution walks up from the target element and prefixes the first
    ''' non-empty RootPath it finds, so one setting on a container scopes every key beneath it.
    ''' </summary>
    Public Shared ReadOnly RootPathProperty As DependencyProperty =
                           DependencyProperty.RegisterAttached("RootPath",
                                                               GetType(String),
                                                               GetType(UIElement),
                                                               New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Second constructor used by Xaml markup for Additional Key in construct
    ''' </summary>
    ''' <param name="key"></param>
    Public Sub New(key As String)
        _key = key
    End Sub

    ''' <summary>
    ''' Second constructor used by Xaml markup for Additional Key in construct
    ''' </summary>
    ''' <param name="key"></param>
    Public Sub New(key As String, defaultValue As String)
        _key = key
        _defaultValue = defaultValue
    End Sub

    ''' <summary>
    ''' Gets the root path
    ''' </summary>
    ''' <param name="element">The element.</param>
    ''' <returns>The path</returns>
    Public Shared Function GetRootPath(element As DependencyObject) As String
        ' Throws instead of returning Nothing, so a missing element is never read as "no root path
        ' set".
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CStr(element.GetValue(TranslateExtension.RootPathProperty))
    End Function

    ''' <summary>
    ''' Sets the root path
    ''' </summary>
    ''' <param name="element">The element.</param>
    ''' <param name="value">The path.</param>
    Public Shared Sub SetRootPath(element As DependencyObject, value As String)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(TranslateExtension.RootPathProperty, value)
    End Sub

    ''' <summary>
    ''' Gets/sets the Key that should be translated.
    ''' </summary>
    ''' <remarks>
    ''' When order is important it is important that this is defined before DefaultValue
    ''' (because of setter resolution of roothpath for binding)
    ''' </remarks>
    <ConstructorArgument("key")>
    Public Property Key As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
        End Set
    End Property
    ''' <summary>
    ''' An empty key makes ResolveKey build the key from element names, type names and the target
    ''' property.
    ''' </summary>
    Private _key As String = String.Empty

    ''' <summary>
    ''' Gets/sets the DefaultValue if no translation for the key can be found.
    ''' </summary>
    <ConstructorArgument("defaultValue")>
    Public Property DefaultValue As String
        Get
            Return _defaultValue
        End Get
        Set(ByVal value As String)
            _defaultValue = value
        End Set
    End Property
    ''' <summary>
    ''' An empty default means the provider is asked for the key alone, and a missing translation
    ''' shows the short key.
    ''' </summary>
    Private _defaultValue As String = String.Empty

    ''' <summary>
    ''' Creates the provided value and can read attached objects if they are declared
    ''' </summary>
    ''' <param name="serviceProvider">Is the current service service provider.</param>
    ''' <returns>Return the associated view</returns>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' An empty key cannot be translated, so markup without a key or a usable target fails
        ' while loading instead of showing a blank label.
        Dim resolvedKey = ResolveKey(serviceProvider)
        If String.IsNullOrEmpty(resolvedKey) Then
            Throw New ArgumentException("Key not specified or invalid key.")
        End If

        ' The target is handed to Translate so it can check design mode against the element that
        ' uses it.
        Dim targetObject = ResolveTargetObject(serviceProvider)

        Dim t = New Translate(targetObject, resolvedKey, _defaultValue)

        'show key in design mode
        If (IsInDesignMode(serviceProvider)) Then
            'return translation
            Return t.Value
        Else
            'return binding
            Dim binding = New Binding("Value")
            ' Binding to Translate.Value means later changes to its Key or DefaultValue reach the
            ' target property.
            binding.Source = t
            Return binding.ProvideValue(serviceProvider)
        End If
    End Function

    ''' <summary>
    ''' Determines if code is executing in design mode.
    ''' </summary>
    ''' <param name="serviceProvider">Is the current service service provider.</param>
    ''' <returns>Return whether it is in design mode</returns>
    Private Function IsInDesignMode(serviceProvider As IServiceProvider) As Boolean
        Dim targetProvider = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)

        ' With no target information, this counts as design mode, so ProvideValue returns a plain
        ' string instead of a binding.
        If (targetProvider Is Nothing) Then
            Return True
        End If

        Dim targetObject = TryCast(targetProvider.TargetObject, DependencyObject)

        If (targetObject Is Nothing) Then
            Return True
        End If

        Return DesignerProperties.GetIsInDesignMode(targetObject)
    End Function

    ''' <summary>
    ''' Resolves the target object
    ''' </summary>
    ''' <param name="serviceProvider">Is the current service service provider.</param>
    ''' <returns>Is the resolved framework element</returns>
    Private Function ResolveTargetObject(serviceProvider As IServiceProvider) As FrameworkElement
        Dim targetProvider = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If targetProvider Is Nothing Then
            Return Nothing
        End If
        Return TryCast(targetProvider.TargetObject, FrameworkElement)
    End Function

    ''' <summary>
    ''' Resolves the key for translation.
    ''' </summary>
    ''' <param name="serviceProvider">Is the current service service provider.</param>
    ''' <returns>Return the resolved key</returns>
    Private Function ResolveKey(serviceProvider As IServiceProvider) As String
        Dim targetPropertyName As String = Nothing

        ' Worked out first because design mode ends the parent walk on its first pass, so no root
        ' path is added.
        Dim isDesignMode = Me.IsInDesignMode(serviceProvider)

        Dim targetProvider = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If targetProvider Is Nothing Then
            Return Nothing
        End If

        Dim targetObject = TryCast(targetProvider.TargetObject, FrameworkElement)

        ' The name comes from whichever descriptor kind the provider supplies. It is only needed
        ' when no explicit key is given.
        If (targetProvider.TargetProperty IsNot Nothing) Then
            If targetProvider.TargetProperty.[GetType]().Equals(GetType(DependencyProperty)) Then
                targetPropertyName = (DirectCast(targetProvider.TargetProperty, DependencyProperty)).Name
            Else
                If TypeOf targetProvider.TargetProperty Is PropertyInfo Then
                    targetPropertyName = (DirectCast(targetProvider.TargetProperty, PropertyInfo)).Name
                Else
                    If TypeOf targetProvider.TargetProperty Is PropertyDescriptor Then
                        targetPropertyName = (DirectCast(targetProvider.TargetProperty, PropertyDescriptor)).Name
                    End If
                End If
            End If
        End If

        ' The key is built from right to left with Insert(0, ...). For example, a Button named
        ' "ok" with property Content gives "okButton.Content". A Button named "okButton" gives the
        ' same key, because the type name is not repeated.
        Dim keyBuilder = New StringBuilder()

        Dim element = targetObject

        'only add element part of key when none is provided
        If String.IsNullOrEmpty(_key) Then
            If Not String.IsNullOrEmpty(targetPropertyName) Then
                keyBuilder.Insert(0, targetPropertyName)
            End If

            If element IsNot Nothing AndAlso
                Not String.IsNullOrEmpty(element.Name) Then
                keyBuilder.Insert(0, ".")
            End If

            If element IsNot Nothing AndAlso Not String.IsNullOrEmpty(element.Name) Then
                ' The type name is added only when the element name does not already contain it.
                If Not element.Name.Contains(element.[GetType]().Name) Then
                    keyBuilder.Insert(0, element.[GetType]().Name)
                End If
                keyBuilder.Insert(0, element.Name)
            End If
        Else
            ' An explicit key is used exactly as given. Parent names are never added to it, and
            ' only a root path can be prefixed.
            keyBuilder.Insert(0, _key)
        End If

        ' For example, with RootPath "Dialogs.Settings" on an ancestor and key "Title", the result
        ' is "Dialogs.Settings.Title". A root path that already ends in "." gets no extra dot.
        While element IsNot Nothing
            'only lookup rootpath if not in designmode
            If isDesignMode Then
                Return keyBuilder.ToString()
            End If

            Dim rootPath = TranslateExtension.GetRootPath(element)
            If Not String.IsNullOrEmpty(rootPath) Then
                If Not rootPath.EndsWith(".") Then
                    keyBuilder.Insert(0, ".")
                End If

                keyBuilder.Insert(0, rootPath)
                Exit While
            Else
                ' This follows logical parents. The walk stops at a parent that is not a
                ' FrameworkElement, and the key then has no root path.
                element = TryCast(element.Parent, FrameworkElement)
                ' Named ancestors are added only to keys built automatically, each as its name
                ' plus its type name unless the name already contains the type.
                If String.IsNullOrEmpty(_key) AndAlso
                    element IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(element.Name) Then

                    keyBuilder.Insert(0, ".")
                    If Not element.Name.Contains(element.[GetType]().Name) Then
                        keyBuilder.Insert(0, element.[GetType]().Name)
                    End If

                    keyBuilder.Insert(0, element.Name)
                End If
            End If
        End While

        Return keyBuilder.ToString()
    End Function

End Class
