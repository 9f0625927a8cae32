' Markup extension that gives a XAML property a translated string. It uses an explicit key, or
' else builds one from the target element's name, type and property plus its named ancestors. It
' then creates a Translate object for that key. Outside the designer it returns a Binding to that
' object's Value, so the property follows later changes; in the designer it returns the plain
' string. The RootPath attached property on an ancestor supplies a fixed key prefix and stops the
' ancestor walk there.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

Public Class TranslateExtension
    Inherits MarkupExtension

    Private _key As String
    ''' <summary>
    ''' Starts empty rather than null, so Translate treats a missing default the same as an empty
    ''' one.
    ''' </summary>
    Private _defaultValue As String = String.Empty
    <ConstructorArgument("key")>
    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

    <ConstructorArgument("defaultValue")>
    Public Property DefaultValue() As String
        Get
            Return _defaultValue
        End Get
        Set(ByVal value As String)
            _defaultValue = value
        End Set
    End Property
    ' Set to indicate from where text translates if the key is ambiguous.
    Public Shared ReadOnly RootPathProperty As DependencyProperty = DependencyProperty.RegisterAttached("RootPath", GetType(String), GetType(UIElement), New FrameworkPropertyMetadata(CType(Nothing, PropertyChangedCallback)))

    Public Shared Function GetRootPath(ByVal element As DependencyObject) As String
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If
        Return CType(element.GetValue(RootPathProperty), String)
    End Function

    Public Shared Sub SetRootPath(ByVal element As DependencyObject, ByVal value As String)

        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If
        element.SetValue(RootPathProperty, value)
    End Sub

    ''' <summary>
    ''' An empty key makes ProvideValue derive the key from the target through ResolveKey.
    ''' </summary>
    Public Sub New()
        _key = String.Empty
    End Sub

    ''' <summary>
    ''' The single argument is default text, not a key; the key stays null, so ProvideValue derives
    ''' it.
    ''' </summary>
    Public Sub New(ByVal defaultValue As String)
        Me.DefaultValue = defaultValue
    End Sub

    Public Sub New(ByVal key As String, ByVal defaultValue As String)
        Me.Key = key
        Me.DefaultValue = defaultValue
    End Sub

    ''' <summary>
    ''' The key comes from the Key property or else from ResolveKey, and having neither throws.
    ''' Default text alone is not enough.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim keyToTranslate As String = Key
        If String.IsNullOrEmpty(keyToTranslate) Then
            keyToTranslate = ResolveKey(serviceProvider)
        End If
        If String.IsNullOrEmpty(keyToTranslate) Then
            Throw New ArgumentException("Key not specified or invalid key.")
        End If

        Dim targetObject As FrameworkElement = ResolveTargetObject(serviceProvider)
        Dim translator As Translate = New Translate(targetObject, keyToTranslate, _defaultValue)
        If (Not IsInDesignMode(serviceProvider)) Then
            Dim relativeBinding = New Binding("Value") With {
                .Source = translator
            }
            ' ProvideValue on the Binding is given the same service provider, so WPF attaches the
            ' binding to the target property rather than assigning the Binding object itself.
            Return relativeBinding.ProvideValue(serviceProvider)
        End If
        Return translator.Value
    End Function

    ''' <summary>
    ''' A missing IProvideValueTarget, or a target that is not a DependencyObject, counts as design
    ''' mode. In those cases ProvideValue returns a plain string instead of a binding.
    ''' </summary>
    Private Function IsInDesignMode(serviceProvider As IServiceProvider) As Boolean
        Dim provideValueTarget = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If provideValueTarget Is Nothing Then
            Return True
        End If
        Dim targetObject = TryCast(provideValueTarget.TargetObject, DependencyObject)
        If targetObject Is Nothing Then
            Return True
        End If
        Return DesignerProperties.GetIsInDesignMode(targetObject)
    End Function

    ''' <summary>
    ''' Returns Nothing for targets that are not FrameworkElements. Translate then runs its
    ''' design-mode check on a fresh DependencyObject.
    ''' </summary>
    Private Function ResolveTargetObject(serviceProvider As IServiceProvider) As FrameworkElement

        Dim provideValueTarget = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If provideValueTarget Is Nothing Then
            Return Nothing
        End If
        Return TryCast(provideValueTarget.TargetObject, FrameworkElement)
    End Function

    ''' <summary>
    ''' Builds the key right to left by inserting at index 0. Example: a Button named "OkButton"
    ''' whose Content is being set, inside a Grid named "LayoutGrid" with RootPath "Dialog", gives
    ''' "Content", then "OkButton.Content", then "LayoutGrid.OkButton.Content", then
    ''' "Dialog.LayoutGrid.OkButton.Content". Unnamed ancestors add nothing. The walk stops at the
    ''' first RootPath or where the logical parent is not a FrameworkElement.
    ''' </summary>
    Private Function ResolveKey(serviceProvider As IServiceProvider) As String
        Dim targetProperty As String = Nothing
        Dim keyBuilder As StringBuilder
        Dim targetElement As FrameworkElement
        Dim designMode = IsInDesignMode(serviceProvider)
        Dim provideValueTarget = DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If provideValueTarget Is Nothing Then
            Return Nothing
        End If

        targetElement = TryCast(provideValueTarget.TargetObject, FrameworkElement)
        If provideValueTarget.TargetProperty IsNot Nothing Then
            ' The type must be exactly DependencyProperty; CLR properties arrive as PropertyInfo
            ' or PropertyDescriptor. Any other type leaves the property part empty.
            If provideValueTarget.TargetProperty.GetType().Equals(GetType(DependencyProperty)) Then
                targetProperty = CType(provideValueTarget.TargetProperty, DependencyProperty).Name
            ElseIf TypeOf provideValueTarget.TargetProperty Is PropertyInfo Then
                targetProperty = CType(provideValueTarget.TargetProperty, PropertyInfo).Name
            ElseIf TypeOf provideValueTarget.TargetProperty Is PropertyDescriptor Then
                targetProperty = CType(provideValueTarget.TargetProperty, PropertyDescriptor).Name
            End If
        End If

        keyBuilder = New StringBuilder()
        If Not String.IsNullOrEmpty(targetProperty) Then
            keyBuilder.Insert(0, targetProperty)
        End If

        ' The separator is added only for a named element, so an unnamed element yields just the
        ' property name, such as "Content".
        If targetElement IsNot Nothing AndAlso Not String.IsNullOrEmpty(targetElement.Name) Then
            keyBuilder.Insert(0, ".")
        End If

        If targetElement IsNot Nothing AndAlso Not String.IsNullOrEmpty(targetElement.Name) Then
            ' The type name is prepended unless the element name already contains it. A Button
            ' named "Ok" gives "OkButton.Content", and one named "OkButton" gives the same key.
            If Not targetElement.Name.Contains(targetElement.GetType().Name) Then
                keyBuilder.Insert(0, targetElement.GetType().Name)
            End If
            keyBuilder.Insert(0, targetElement.Name)
        End If

        While targetElement IsNot Nothing
            ' In the designer only the element's own segment is used; no RootPath or ancestor
            ' names are added.
            If designMode Then
                Return keyBuilder.ToString()
            End If

            Dim rootPath As String = GetRootPath(targetElement)
            If Not String.IsNullOrEmpty(rootPath) Then
                ' A RootPath that already ends in "." gets no extra separator, so "Dialog." and
                ' "Dialog" give the same key.
                If Not rootPath.EndsWith(".") Then
                    keyBuilder.Insert(0, ".")
                End If
                keyBuilder.Insert(0, rootPath)
                Exit While
            End If

            ' Parent is the logical parent. Once it is not a FrameworkElement, the loop ends and
            ' the key built so far is returned.
            targetElement = TryCast(targetElement.Parent, FrameworkElement)
            If targetElement IsNot Nothing AndAlso Not String.IsNullOrEmpty(targetElement.Name) Then
                keyBuilder.Insert(0, ".")
                If Not targetElement.Name.Contains(targetElement.GetType().Name) Then
                    keyBuilder.Insert(0, targetElement.GetType.Name)
                End If
                keyBuilder.Insert(0, targetElement.Name)
            End If

        End While
        Return keyBuilder.ToString()
    End Function

End Class
