' Supplies translated strings to XAML properties. TranslateExtension works out a translation key:
' either the explicit Key, or one built from the target element's name, its type and the target
' property, plus the names of named ancestors. It then prefixes the key with the nearest RootPath
' attached value found up the logical tree. The key goes into a Translate object, which resolves
' an ITranslationProvider from the current Unity container and stores the result in its Value
' dependency property. Outside the designer the target is bound to that Value; in the designer it
' gets the plain string.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

Public Class TranslateExtension
    Inherits MarkupExtension

#Region "Methods"
    ''' <summary>
    '''   RootPath Attached Property
    ''' </summary>
    Public Shared ReadOnly RootPathProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached( _
            "RootPath", _
            GetType(String), _
            GetType(UIElement), _
            New FrameworkPropertyMetadata())

    ''' <summary>
    '''   Gets the RootPath attached property.
    ''' </summary>
    ''' <param name = "element">Element from which the property value is read.</param>
    Public Shared Function GetRootPath(ByVal element As DependencyObject) As String
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        ' Gives Nothing when RootPath was never set; ResolveKey treats that like an empty string
        ' and keeps walking up.
        Return CStr(element.GetValue(RootPathProperty))
    End Function

    ''' <summary>
    '''   Sets the RootPath attached property.
    ''' </summary>
    ''' <param name = "element">Element to which the property value is written.</param>
    ''' <param name = "value">New value.</param>
    Public Shared Sub SetRootPath(ByVal element As DependencyObject, ByVal value As String)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(RootPathProperty, value)
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' An empty Key makes ResolveKey build the key from the target's names and its target property.
    ''' </summary>
    Public Sub New()
        _defaultValue = String.Empty
        _key = String.Empty
    End Sub

    Public Sub New(ByVal key As String)
        _defaultValue = String.Empty
        _key = key
    End Sub

    Public Sub New(ByVal key As String, ByVal defaultValue As String)
        _defaultValue = String.Empty

        _key = key

        _defaultValue = defaultValue
    End Sub

#End Region

#Region "Props"

    Private _key As String
    ''' <summary>
    ''' ConstructorArgument ties Key and DefaultValue to the constructor parameters of the same
    ''' names, so the positional and named XAML forms map onto each other.
    ''' </summary>
    <ConstructorArgument("key")> _
    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

    Private _defaultValue As String
    <ConstructorArgument("defaultValue")> _
    Public Property DefaultValue() As String
        Get
            Return _defaultValue
        End Get
        Set(ByVal value As String)
            _defaultValue = value
        End Set
    End Property

#End Region

#Region "Overrides"

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        '// Attempt to resolve the key.
        Dim resolvedKey As String = ResolveKey(serviceProvider)

        '// If the resolvedKey is empty by now we have an error.
        If String.IsNullOrEmpty(resolvedKey) Then
            ' Reached when no Key was given and there was neither a target property name nor a
            ' named target element, for example when the IProvideValueTarget service is missing.
            Throw New ArgumentException("Key not specified or invalid key.")
        End If

        '// Attempt to get a resolved target object
        Dim resolvedTargetObject As FrameworkElement = ResolveTargetObject(serviceProvider)
        ' resolvedTargetObject may be Nothing; Translate then runs its design-mode check against a
        ' fresh DependencyObject.
        Dim translate As New Translate(resolvedTargetObject, resolvedKey, _defaultValue)

        '// If we are in design mode we do not return a Binding but a simple value
        If IsInDesignMode(serviceProvider) Then
            ' The designer gets the string computed once, with no binding, so later changes to Key
            ' or DefaultValue do not reach it.
            Return translate.Value
        End If

        ' Translate.Value is a dependency property, and Translate's Key and DefaultValue setters
        ' recompute it, so those changes flow to the bound target.
        Dim binding As New Binding("Value")
        binding.Source = translate
        ' Calling ProvideValue on the Binding with the same service provider attaches it to the
        ' same target object and property.
        Return binding.ProvideValue(serviceProvider)
    End Function

    ''' <summary>
    ''' A missing target service, or a target that is not a DependencyObject, counts as design mode,
    ''' so ProvideValue returns a plain string instead of a binding.
    ''' </summary>
    Private Function IsInDesignMode(ByVal serviceProvider As IServiceProvider) As Boolean
        Dim target = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If target Is Nothing Then
            Return True
        End If

        Dim targetObject = TryCast(target.TargetObject, DependencyObject)

        If targetObject Is Nothing Then
            Return True
        End If

        Return DesignerProperties.GetIsInDesignMode(targetObject)
    End Function

    Private Function ResolveTargetObject(ByVal serviceProvider As IServiceProvider) As FrameworkElement
        Dim target = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If target Is Nothing Then
            Return Nothing
        End If

        ' A target that is not a FrameworkElement gives Nothing, as in ResolveKey.
        Return TryCast(target.TargetObject, FrameworkElement)
    End Function

    ''' <summary>
    ''' Builds the key inside out. Example: a TextBlock named title with target property Text,
    ''' inside a Grid named mainGrid, inside an unnamed Window whose RootPath is Main. The first
    ''' pass gives titleTextBlock.Text. The Grid adds mainGrid. and no type, because its name
    ''' already contains Grid. The Window adds no name, and its RootPath then completes the key as
    ''' Main.mainGrid.titleTextBlock.Text.
    ''' </summary>
    Private Function ResolveKey(ByVal serviceProvider As IServiceProvider) As String
        Dim translationKeyPropertyName As String = Nothing
        Dim inDesignMode As Boolean = IsInDesignMode(serviceProvider)
        Dim target = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)

        If target Is Nothing Then
            Return Nothing
        End If

        Dim targetElement As FrameworkElement = TryCast(target.TargetObject, FrameworkElement)

        ' The name comes from a DependencyProperty, a CLR PropertyInfo or a PropertyDescriptor;
        ' any other kind of target property leaves it Nothing.
        If target.TargetProperty IsNot Nothing Then
            If target.TargetProperty.[GetType]().Equals(GetType(DependencyProperty)) Then
                translationKeyPropertyName = DirectCast(target.TargetProperty, DependencyProperty).Name
            ElseIf TypeOf target.TargetProperty Is PropertyInfo Then
                translationKeyPropertyName = DirectCast(target.TargetProperty, PropertyInfo).Name
            ElseIf TypeOf target.TargetProperty Is PropertyDescriptor Then
                translationKeyPropertyName = DirectCast(target.TargetProperty, PropertyDescriptor).Name
            End If
        End If

        Dim sb As New StringBuilder()
        Dim currentFrameworkElement As FrameworkElement = targetElement

        ' Auto key: property name, and for a named element a dot, its type name unless the name
        ' already contains it, then the name. An unnamed element gives just the property name,
        ' e.g. Text.
        If String.IsNullOrEmpty(_key) Then
            If Not String.IsNullOrEmpty(translationKeyPropertyName) Then
                sb.Insert(0, translationKeyPropertyName)
            End If

            If currentFrameworkElement IsNot Nothing AndAlso Not String.IsNullOrEmpty(currentFrameworkElement.Name) Then
                sb.Insert(0, ".")
            End If

            If currentFrameworkElement IsNot Nothing AndAlso Not String.IsNullOrEmpty(currentFrameworkElement.Name) Then
                If Not currentFrameworkElement.Name.Contains(currentFrameworkElement.[GetType]().Name) Then
                    sb.Insert(0, currentFrameworkElement.[GetType]().Name)
                End If

                sb.Insert(0, currentFrameworkElement.Name)
            End If
        Else
            ' An explicit Key is taken as is; the loop below adds no ancestor names to it, only a
            ' RootPath prefix.
            sb.Insert(0, _key)
        End If

        While currentFrameworkElement IsNot Nothing
            ' In the designer the loop returns on its first pass, before any RootPath is read, so
            ' designer keys never carry the prefix.
            If inDesignMode Then
                Return sb.ToString()
            End If

            Dim rootPath As String = GetRootPath(currentFrameworkElement)

            ' The first non-empty RootPath on the element or an ancestor ends the walk. A dot is
            ' added unless the RootPath already ends with one, so RootPath Main and RootPath Main.
            ' both turn key Save into Main.Save.
            If Not String.IsNullOrEmpty(rootPath) Then
                If Not rootPath.EndsWith(".") Then
                    sb.Insert(0, ".")
                End If
                sb.Insert(0, rootPath)
                Exit While
            End If

            ' Follows the logical Parent; a parent that is not a FrameworkElement, or no parent,
            ' ends the loop without a RootPath prefix.
            currentFrameworkElement = TryCast(currentFrameworkElement.Parent, FrameworkElement)

            ' For auto keys, each named ancestor is prepended the same way as the target: name,
            ' type name unless contained, then a dot.
            If String.IsNullOrEmpty(_key) AndAlso currentFrameworkElement IsNot Nothing AndAlso Not String.IsNullOrEmpty(currentFrameworkElement.Name) Then
                sb.Insert(0, ".")
                If Not currentFrameworkElement.Name.Contains(currentFrameworkElement.[GetType]().Name) Then
                    sb.Insert(0, currentFrameworkElement.[GetType]().Name)
                End If

                sb.Insert(0, currentFrameworkElement.Name)
            End If
        End While
        Return sb.ToString()
    End Function
#End Region

#Region "Fields"

#End Region

End Class

''' <summary>
''' Binding source holding one key and default, with the translated text kept in Value. Setting Key
''' or DefaultValue re-runs UpdateValue, so bound targets refresh.
''' </summary>
Public Class Translate
    Inherits DependencyObject

#Region "Props"
    Private _targetObject As FrameworkElement
    Public ReadOnly Property TargetObject() As FrameworkElement
        Get
            Return Me._targetObject
        End Get
    End Property

    Private _key As String
    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
            UpdateValue()
        End Set
    End Property

    Private ReadOnly Property ShortKey() As String
        Get
            ' Keeps only the last two dot-separated segments, so a.b.c gives b.c; a key without a
            ' dot, or Nothing, is returned as is.
            If _key Is Nothing OrElse Not _key.Contains(".") Then
                Return _key
            Else
                Dim parts As String() = Key.Split(New Char() {"."c})
                Dim count As Integer = parts.Count() - 1
                Return String.Format("{0}.{1}", parts(count - 1), parts(count))
            End If
        End Get
    End Property


    Private _defaultValue As String
    Public Property DefaultValue() As String
        Get
            Return _defaultValue
        End Get
        Set(ByVal value As String)
            _defaultValue = value
            UpdateValue()
        End Set
    End Property

    Private WithEvents _translationProvider As ITranslationProvider

    Public ReadOnly Property TranslationProvider() As ITranslationProvider
        Get
            Return _translationProvider
        End Get
    End Property


    ''' <summary>
    ''' The extention must use a change handler to update this shadow property and
    ''' Binding to UpdateTarget().
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.[Register]("Value", GetType(String), GetType(Translate), New FrameworkPropertyMetadata())

    Public Property Value() As String
        Get
            Return CStr(GetValue(ValueProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ValueProperty, value)
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Computes the displayed text. In the designer, or without a provider, a non-empty
    ''' DefaultValue wins, otherwise ShortKey; for example, key Main.mainGrid.titleTextBlock.Text
    ''' with no default shows titleTextBlock.Text.
    ''' </summary>
    Private Sub UpdateValue()
        Dim newValue As String
        If IsInDesignMode Or _translationProvider Is Nothing Then
            If String.IsNullOrEmpty(_defaultValue) Then
                newValue = ShortKey
            Else
                newValue = _defaultValue
            End If
        Else
            ' The overload that takes a default is used only when DefaultValue is non-empty.
            If String.IsNullOrEmpty(_defaultValue) Then
                newValue = _translationProvider.Translate(_key)

            Else
                newValue = _translationProvider.Translate(_key, _defaultValue)
            End If
            ' An empty translation falls back to ShortKey, as in the designer.
            If String.IsNullOrEmpty(newValue) Then
                newValue = ShortKey
            ElseIf newValue.StartsWith("&") Then
                ' Only a leading ampersand is replaced, with the underscore WPF reads as an
                ' access-key marker: &Save becomes _Save.
                newValue = "_" + newValue.Substring(1)
            End If
        End If
        Me.Value = newValue
    End Sub

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Fields are assigned directly rather than through the Key and DefaultValue setters, so
    ''' UpdateValue runs only once, after the provider is resolved. _targetObject must be set before
    ''' IsInDesignMode reads it.
    ''' </summary>
    Friend Sub New(ByVal targetObject As FrameworkElement, ByVal key As String, ByVal defaultValue As String)
        MyBase.New()
        Me._targetObject = targetObject
        _defaultValue = defaultValue
        _key = key
        If Not IsInDesignMode Then
            ' Nothing here catches a failed resolution, so such an error surfaces from this
            ' constructor and out of ProvideValue.
            _translationProvider = UnityContainerExtensions.Resolve(Of ITranslationProvider)(EnterpriseLibrary.Unity.CurrentContainer)
        End If
        ' Update Shadow Property, Value
        UpdateValue()
    End Sub

    ''' <summary>
    ''' With no key, default or target, the first UpdateValue runs with Nothing values; set Key
    ''' afterwards to get real text.
    ''' </summary>
    Public Sub New()
        If Not IsInDesignMode Then
            _translationProvider = UnityContainerExtensions.Resolve(Of ITranslationProvider)(EnterpriseLibrary.Unity.CurrentContainer)
        End If
        ' Update Shadow Property, Value
        UpdateValue()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Without a target, the design-mode check falls back to a freshly created DependencyObject.
    ''' </summary>
    Private ReadOnly Property IsInDesignMode() As Boolean
        Get
            If _targetObject Is Nothing Then
                Return DesignerProperties.GetIsInDesignMode(New DependencyObject())
            End If
            ' CheckAccess tests this Translate object's own dispatcher thread; from another
            ' thread, the check is run through Dispatcher.Invoke, which blocks until it completes.
            If CheckAccess() Then
                Return DesignerProperties.GetIsInDesignMode(_targetObject)
            Else
                Return CBool(Dispatcher.Invoke(New Func(Of DependencyObject, Boolean)(AddressOf DesignerProperties.GetIsInDesignMode), TargetObject))
            End If
        End Get
    End Property

#End Region
End Class
