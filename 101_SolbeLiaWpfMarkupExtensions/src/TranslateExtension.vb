' Provides a XAML markup extension that turns a translation key into text for the property it is
' applied to. ProvideValue uses the explicit Key when one is given. Otherwise ResolveKey builds a
' key from the target property name, the named elements up the logical Parent chain, and the
' nearest RootPath attached value. The key goes into a new Translate object. At design time the
' target receives that object's text directly; at run time it receives a binding to the object's
' Value property.
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports SolbeLia.EnterpriseLibrary


Imports SolbeLia.Interfaces.Application

#Region " CwTranslateExtension "
Public Class TranslateExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Explicit translation key; when it is Nothing or empty, ProvideValue derives one from the
    ''' element tree instead.
    ''' </summary>
    Private _key As String
    ''' <summary>
    ''' Starts empty, so unless a constructor or XAML sets it, Translate receives an empty default
    ''' and falls back to the provider or the short key.
    ''' </summary>
    Private _defaultValue As String = String.Empty

    Public Shared ReadOnly RootPathProperty As DependencyProperty

    Shared Sub New()
        ' Registered in the shared constructor so the field is set before GetRootPath or
        ' SetRootPath can read it; UIElement is the owner type and the default is Nothing.
        RootPathProperty = DependencyProperty.RegisterAttached("RootPath", GetType(String), GetType(UIElement), New FrameworkPropertyMetadata(Nothing))
    End Sub

    ''' <summary>
    ''' Reads the RootPath attached to an element; ResolveKey calls it on the target and then on
    ''' each ancestor.
    ''' </summary>
    Public Shared Function GetRootPath(element As DependencyObject) As String
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CStr(element.GetValue(RootPathProperty))
    End Function

    'SetRootPath is called by the XAML processor to set the root path on
    'the element to which this attached property is applied.
    Public Shared Sub SetRootPath(element As DependencyObject, value As String)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(RootPathProperty, value)
    End Sub


    Public Sub New()
        _key = String.Empty
    End Sub

    ''' <summary>
    ''' With a single positional argument, as in {Translate 'Save'}, the argument becomes the
    ''' default text and Key stays Nothing, so the key is resolved from the tree.
    ''' </summary>
    Public Sub New(defaultValue As String)
        _defaultValue = defaultValue
    End Sub

    Public Sub New(key As String, defaultValue As String)
        _key = key
        _defaultValue = defaultValue
    End Sub

    <ConstructorArgument("key")> _
    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
        End Set
    End Property


    <ConstructorArgument("defaultValue")> _
    Public Property DefaultValue() As String
        Get
            Return _defaultValue
        End Get
        Set(value As String)
            _defaultValue = value
        End Set
    End Property


    ''' <summary>
    ''' Resolves the key, builds a Translate tied to the target element, and returns either its
    ''' current text or a binding to it.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim resolvedKey As String


        resolvedKey = Key

        If String.IsNullOrEmpty(resolvedKey) Then
            resolvedKey = ResolveKey(serviceProvider)
        End If

        If String.IsNullOrEmpty(resolvedKey) Then
            ' Reached when Key is empty and ResolveKey yields nothing, for instance when no
            ' IProvideValueTarget service is available.
            Throw New ArgumentException("Key not specified or invalid key.")
        End If

        Dim targetObject As FrameworkElement
        targetObject = ResolveTargetObject(serviceProvider)


        Dim translate As Translate = New Translate(targetObject, resolvedKey, Me._defaultValue)


        ' At design time, or when the target is not a DependencyObject, the property gets
        ' Translate's current text as a plain string with no binding, so it will not follow later
        ' changes to Value.
        If Me.IsInDesignMode(serviceProvider) Then
            Return translate.Value
        End If

        'binding source
        Dim binding_ As Binding = New Binding("Value")
        binding_.Source = translate
        ' Binding's own ProvideValue produces the expression WPF attaches to the target property,
        ' so later changes to Translate.Value reach the target.
        Return binding_.ProvideValue(serviceProvider)

    End Function

    ''' <summary>
    ''' Treats a missing IProvideValueTarget, or a target that is not a DependencyObject, as design
    ''' mode; ProvideValue and ResolveKey both use this to skip work that needs a live tree.
    ''' </summary>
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


    ''' <summary>
    ''' Returns Nothing when the target is not a FrameworkElement; Translate then checks design mode
    ''' against a new DependencyObject instead.
    ''' </summary>
    Private Function ResolveTargetObject(serviceProvider As IServiceProvider) As FrameworkElement
        Dim provideValueTarget As IProvideValueTarget = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If provideValueTarget Is Nothing Then
            Return Nothing
        End If

        Return TryCast(provideValueTarget.TargetObject, FrameworkElement)
    End Function


    ''' <summary>
    ''' Builds the key right to left as RootPath, then element name and type, then property.
    ''' Example: a TextBlock named titleTextBlock setting Text, inside an unnamed Grid under a
    ''' Window whose RootPath is view.Main, gives view.Main.titleTextBlock.Text.
    ''' </summary>
    Private Function ResolveKey(serviceProvider As IServiceProvider) As String
        Dim isInDesignMode As Boolean = Me.IsInDesignMode(serviceProvider)

        Dim provideValueTarget As IProvideValueTarget = CType(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
        If provideValueTarget Is Nothing Then
            Return Nothing
        End If

        Dim targetObject As FrameworkElement = TryCast(provideValueTarget.TargetObject, FrameworkElement)
        Dim targetPropertyName As String = Nothing
        If provideValueTarget.TargetProperty IsNot Nothing Then
            ' The runtime type is compared exactly, except that any PropertyInfo or
            ' PropertyDescriptor matches. A TargetProperty of any other type leaves the name
            ' Nothing, and the key gets no property segment.
            If provideValueTarget.TargetProperty.[GetType]().Equals(GetType(DependencyProperty)) Then
                targetPropertyName = (CType(provideValueTarget.TargetProperty, DependencyProperty)).Name
            ElseIf TypeOf provideValueTarget.TargetProperty Is PropertyInfo Then
                targetPropertyName = (CType(provideValueTarget.TargetProperty, PropertyInfo)).Name
            ElseIf TypeOf provideValueTarget.TargetProperty Is PropertyDescriptor Then
                targetPropertyName = (CType(provideValueTarget.TargetProperty, PropertyDescriptor)).Name
            End If
        End If

        Dim sb As New System.Text.StringBuilder()
        'if we have a target property name, that will always be the 
        'last part of the key so insert it in first
        If Not String.IsNullOrEmpty(targetPropertyName) Then
            sb.Insert(0, targetPropertyName)
        End If

        Dim element As FrameworkElement = targetObject
        If element IsNot Nothing AndAlso Not String.IsNullOrEmpty(element.Name) Then
            ' The dot that separates the element segment from the property is added whenever the
            ' element is named, even when there is no property name, which leaves a trailing dot.
            sb.Insert(0, ".")
        End If

        'element name
        If element IsNot Nothing AndAlso Not String.IsNullOrEmpty(element.Name) Then
            ' The type name is appended to the element name unless the name already contains it,
            ' compared case-sensitively: a TextBlock named title gives titleTextBlock, and one
            ' named titleTextBlock stays as is.
            If Not element.Name.Contains(element.[GetType]().Name) Then
                sb.Insert(0, element.[GetType]().Name)
            End If

            sb.Insert(0, element.Name)
        End If

        'build the key from the names of the objects in the tree
        'until an element with a root path is found
        While element IsNot Nothing
            ' In design mode the key stops after the target's own segments; no ancestor or
            ' RootPath is added.
            If isInDesignMode Then
                Return sb.ToString()
            End If

            ' RootPath is checked on the target first and then on each ancestor, so the nearest
            ' one wins and ends the walk; a RootPath that already ends in a dot does not get a
            ' second one.
            Dim rootPath As String = GetRootPath(element)
            If Not String.IsNullOrEmpty(rootPath) Then
                If Not rootPath.EndsWith(".") Then
                    sb.Insert(0, ".")
                End If
                sb.Insert(0, rootPath)
                Exit While
            End If

            ' Follows the logical Parent. The walk ends without a RootPath when the parent is
            ' Nothing or not a FrameworkElement, and unnamed ancestors add no segment.
            element = TryCast(element.Parent, FrameworkElement)
            If element IsNot Nothing AndAlso Not String.IsNullOrEmpty(element.Name) Then
                sb.Insert(0, ".")
                If Not element.Name.Contains(element.[GetType]().Name) Then
                    sb.Insert(0, element.[GetType]().Name)
                End If

                sb.Insert(0, element.Name)
            End If
        End While

        Return sb.ToString()
    End Function


End Class
#End Region
