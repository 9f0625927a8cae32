Imports SolbeLia.Interfaces.Application
Imports SolbeLia.EnterpriseLibrary
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Translates strings in a windowed user interface.
''' </summary>
Public Class TranslateExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Identifies the <see cref="RootPathProperty" /> dependency property.
    ''' </summary>

    Public Shared ReadOnly RootPathProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached( _
            "RootPath", _
            GetType(String), _
            GetType(TranslateExtension), _
            New FrameworkPropertyMetadata( _
                Nothing _
            ))

    ''' <summary>
    ''' Creates a new translation markup extension that translates a dynamic key.
    ''' </summary>

    Public Sub New()
        ' An empty key makes ResolveKey build one from the target element's name, type and
        ' property.
        _Key = String.Empty
    End Sub

    ''' <summary>
    ''' Creates a new translation markup extension that translates the given key.
    ''' </summary>
    ''' <param name="key">The key to translate.</param>

    Public Sub New(ByVal key As String)
        _Key = key
    End Sub

    ''' <summary>
    ''' Creates a new translation markup extension that translates the given key.
    ''' </summary>
    ''' <param name="key">The key to translate.</param>
    ''' <param name="defaultValue">The default value to use for non-existent keys.</param>

    Public Sub New(ByVal key As String, ByVal defaultValue As String)
        _Key = key
        _DefaultValue = defaultValue
    End Sub

    ''' <summary>
    ''' Gets a value indicating the root path associated with the given element.
    ''' </summary>
    ''' <remarks>
    ''' This is an attached property.  This property value informs the translation
    ''' extension the path to append to the generated key for translation.
    ''' </remarks>
    ''' <param name="element">The object for which the value is to be retrieved.</param>
    ''' <returns>A string value to bind to the root path property.</returns>

    Public Shared Function GetRootPath(element As DependencyObject) As String
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CStr(element.GetValue(TranslateExtension.RootPathProperty))

    End Function

    ''' <summary>
    ''' Sets a value indicating the root path associated with the given element.
    ''' </summary>
    ''' <remarks>
    ''' This is an attached property.  This property value informs the translation
    ''' extension the path to append to the generated key for translation.
    ''' </remarks>
    ''' <param name="element">The object for which the value is to be set.</param>
    ''' <param name="value">A string value that holds the root path of the given element.</param>

    Public Shared Sub SetRootPath(element As DependencyObject, value As String)
        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(TranslateExtension.RootPathProperty, value)

    End Sub

    Dim _Key As String
    ''' <summary>
    ''' Gets or sets the key to translate.
    ''' </summary>
    ''' <returns>
    ''' The key to translate.  This value could also be left blank to autogenerate
    ''' this value based on the element to which the extension is applied.
    ''' </returns>
    <ConstructorArgument("key")>
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property

    Dim _DefaultValue As String = String.Empty
    ''' <summary>
    ''' Gets or sets the default to use instead of the key name if it cannot be translated.
    ''' </summary>
    ''' <returns>
    ''' The default value to use if the key could not be translated.
    ''' </returns>
    <ConstructorArgument("defaultValue")>
    Public Property DefaultValue() As String
        Get
            Return _DefaultValue
        End Get
        Set(value As String)
            _DefaultValue = value
        End Set
    End Property


    ''' <summary>
    ''' Gets a value that represents the provided value of the current instance.
    ''' </summary>
    ''' <remarks>
    ''' The return value is generally a binding which, when evaluated, sets the text
    ''' of a text displaying element to the translated value.  In design mode the
    ''' translated value is returned as a string instead.
    ''' </remarks>
    ''' <param name="serviceProvider">Provider of the target object and property.</param>
    ''' <returns>An object value that is set as the value of the target property for this markup extension.</returns>

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object

        ' Attempt to resolve the key
        Dim resolvedKey As String = ResolveKey(serviceProvider)
        ' A key that resolves empty fails while the markup loads instead of showing blank text.
        If String.IsNullOrEmpty(resolvedKey) Then
            Throw New ArgumentException("Key not specified or invalid key.")
        End If

        ' Attempt to get a reference to the framework element
        Dim targetElement As FrameworkElement = ResolveTargetObject(serviceProvider)

        ' Create the translation instance
        Dim translation As Translate = New Translate(targetElement, resolvedKey, _DefaultValue)

        ' If run in design mode, return the value immediately

        If IsInDesignMode(serviceProvider) Then
            ' In design mode the designer gets a plain string and no translation service is
            ' resolved.
            Return translation.Value
        End If

        ' Build the standard binding
        Dim valueBinding As New Binding("Value")
        valueBinding.Source = translation

        ' Return the corresponding value when the binding is applied
        Return valueBinding.ProvideValue(serviceProvider)

    End Function

    ''' <summary>
    ''' Determines whether the target of this extension is in design mode.
    ''' </summary>
    ''' <param name="serviceProvider">The current service provider.</param>

    Private Function IsInDesignMode(ByVal serviceProvider As IServiceProvider) As Boolean

        Dim service As IProvideValueTarget = _
            DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), _
                       IProvideValueTarget)

        ' Without a provide-value target there is no element to ask, so it is treated as design
        ' mode.
        If service Is Nothing Then
            Return True
        End If

        Dim targetDependencyObject As DependencyObject = TryCast(service.TargetObject, DependencyObject)
        ' A target that is not a DependencyObject, such as a Setter, therefore gets a plain string
        ' instead of a binding.
        If targetDependencyObject Is Nothing Then
            Return True
        End If

        Return DesignerProperties.GetIsInDesignMode(targetDependencyObject)

    End Function

    ''' <summary>
    ''' Attempts to get a frameworkElement reference by getting the target of
    ''' the translation markup extension.
    ''' </summary>
    ''' <param name="serviceProvider">The current service provider.</param>
    ''' <returns>Returns a frameworkElement; otherwise returns nothing.</returns>

    Private Function ResolveTargetObject(serviceProvider As IServiceProvider) As FrameworkElement
        ' Get an IProvideValueTarget object that lets us access the target object and property
        Dim service As IProvideValueTarget = _
            DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), _
                       IProvideValueTarget)
        If service Is Nothing Then
            Return Nothing
        End If

        ' TryCast returns Nothing when the target is not a FrameworkElement.
        Return TryCast(service.TargetObject, FrameworkElement)

    End Function


    ''' <summary>
    ''' Attempts to resolve a key based on the element to which the translation
    ''' markup extension is applied and whether this is run in design mode.
    ''' </summary>
    ''' <param name="serviceProvider">The current service provider.</param>
    ''' <returns>A string value containing the resolved key.</returns>

    Private Function ResolveKey(ByVal serviceProvider As IServiceProvider) As String

        Dim targetPropertyName As String = Nothing
        Dim runInDesignMode As Boolean = IsInDesignMode(serviceProvider)

        Dim service As IProvideValueTarget = _
            DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), _
                       IProvideValueTarget)

        ' Generate a key based on the element to which this is applied
        If service Is Nothing Then
            Return Nothing
        End If

        ' Capture the target item
        Dim hostObject As FrameworkElement = TryCast(service.TargetObject, FrameworkElement)

        ' Capture the target property name
        If service.TargetProperty IsNot Nothing Then
            If service.TargetProperty.GetType().Equals(GetType(DependencyProperty)) Then
                targetPropertyName = DirectCast(service.TargetProperty, DependencyProperty).Name
            ElseIf TypeOf service.TargetProperty Is System.Reflection.PropertyInfo Then
                targetPropertyName = DirectCast(service.TargetProperty, System.Reflection.PropertyInfo).Name
            ElseIf TypeOf service.TargetProperty Is System.ComponentModel.PropertyDescriptor Then
                targetPropertyName = DirectCast(service.TargetProperty, System.ComponentModel.PropertyDescriptor).Name
            End If
        End If

        ' Construct a key based on the object's parent path
        Dim keyBuilder As New Text.StringBuilder()
        Dim walker As FrameworkElement = hostObject

        ' Auto key: element name, then its type name unless the name already contains it, then the
        ' property. A TextBlock named "Title" on Text gives "TitleTextBlock.Text"; one named
        ' "TitleTextBlock" gives the same; an unnamed one gives "Text".
        If String.IsNullOrEmpty(_Key) Then
            If Not String.IsNullOrEmpty(targetPropertyName) Then
                keyBuilder.Insert(0, targetPropertyName)
            End If

            If walker IsNot Nothing AndAlso Not String.IsNullOrEmpty(walker.Name) Then
                keyBuilder.Insert(0, ".")
            End If

            If walker IsNot Nothing AndAlso Not String.IsNullOrEmpty(walker.Name) Then

                If Not walker.Name.Contains(walker.GetType.Name) Then
                    keyBuilder.Insert(0, walker.GetType.Name)
                End If

                keyBuilder.Insert(0, walker.Name)

            End If

        Else
            ' An explicit key is used as given; outside design mode it still gets a root path
            ' prefixed below.
            keyBuilder.Insert(0, _Key)

        End If

        ' If design mode simply use the underlying element's name.

        If runInDesignMode Then
            ' Design-mode keys never get the root path or ancestor names.
            Return keyBuilder.ToString
        End If

        ' If run in non-design mode, attempt to construct a key

        While walker IsNot Nothing

            Dim rootPath As String = GetRootPath(walker)
            If Not String.IsNullOrEmpty(rootPath) Then
                ' A root path ending in "." gets no second dot: "Props." and "Props" give the same
                ' key.
                If Not rootPath.EndsWith(".") Then
                    keyBuilder.Insert(0, ".")
                End If

                keyBuilder.Insert(0, rootPath)
                Exit While
            End If

            ' A parent that is not a FrameworkElement ends the walk without a root path.
            walker = TryCast(walker.Parent, FrameworkElement)

            If String.IsNullOrEmpty(_Key) AndAlso walker IsNot Nothing AndAlso Not String.IsNullOrEmpty(walker.Name) Then
                keyBuilder.Insert(0, ".")

                If Not walker.Name.Contains(walker.GetType.Name) Then
                    keyBuilder.Insert(0, walker.GetType.Name)
                End If

                keyBuilder.Insert(0, walker.Name)

            End If
        End While

        ' Return the generated key
        Return keyBuilder.ToString

    End Function

End Class
