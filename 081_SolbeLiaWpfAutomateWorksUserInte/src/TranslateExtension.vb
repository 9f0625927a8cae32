' XAML markup extension that supplies translated text: it builds a lookup key, wraps it with a
' default in a Translate object, and binds the target property to that object's Value. Without an
' explicit key, the key is made from the target property, the element's name and type, and the
' names and types of named ancestors. Climbing the logical tree stops at the first element
' carrying the RootPath attached property, whose value becomes the key prefix. In the designer the
' key gets no prefix and the value is returned as a plain string.
Imports System.Windows
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports System.Windows.Data
Imports System.Windows.Markup

Public Class TranslateExtension
  Inherits MarkupExtension

  Private _key As String
  Private _defaultValue As String = String.Empty

  ''' <summary>
  ''' Attached RootPath, read on each element separately (the metadata does not make it inherit)
  ''' while ResolveKey walks up the Parent chain.
  ''' </summary>
  Public Shared ReadOnly RootPathProperty As DependencyProperty =
                             DependencyProperty.RegisterAttached("RootPath", GetType(String), GetType(UIElement),
                                                                 New FrameworkPropertyMetadata(Nothing))

  Public Sub New()
    _key = String.Empty
  End Sub

  Public Sub New(key As String)
    _key = key
  End Sub

  Public Sub New(key As String, defaultValue As String)
    _key = key
    _defaultValue = defaultValue
  End Sub

  Public Shared Function GetRootPath(element As DependencyObject) As String
    If element Is Nothing Then
      Throw New ArgumentNullException("element")
    End If

    Return CStr(element.GetValue(RootPathProperty))
  End Function

  Public Shared Sub SetRootPath(element As DependencyObject, value As String)
    If element Is Nothing Then
      Throw New ArgumentNullException("element")
    End If

    element.SetValue(RootPathProperty, value)
  End Sub

  ''' <summary>
  ''' Tells XAML serialization that Key corresponds to the key constructor argument.
  ''' </summary>
  <ConstructorArgument("key")>
  Public Property Key() As String
    Get
      Return _key
    End Get
    Set(value As String)
      _key = value
    End Set
  End Property

  <ConstructorArgument("defaultValue")>
  Public Property DefaultValue() As String
    Get
      Return _defaultValue
    End Get
    Set(value As String)
      _defaultValue = value
    End Set
  End Property

  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    Dim resolvedKey = ResolveKey(serviceProvider)
    ' ResolveKey returns Nothing when there is no IProvideValueTarget service, and an empty string
    ' when there is no key, no target property and no named element; both cases are rejected here.
    If String.IsNullOrEmpty(resolvedKey) Then Throw New ArgumentException("Key not specified or invalid key.")

    Dim targetObject = ResolveTargetObject(serviceProvider)
    Dim translation = New Translate(targetObject, resolvedKey, _defaultValue)

    ' In the designer the current Value is returned once, with no binding.
    If IsInDesignMode(serviceProvider) Then Return translation.Value

    Dim valueBinding As New Binding("Value")
    valueBinding.Source = translation
    Return valueBinding.ProvideValue(serviceProvider)
  End Function

  ''' <summary>
  ''' A missing provide-target service or a target that is not a DependencyObject counts as design
  ''' mode, so such targets also get a plain value.
  ''' </summary>
  Private Function IsInDesignMode(serviceProvider As IServiceProvider) As Boolean
    Dim provideTarget =
      DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
    If provideTarget Is Nothing Then
      Return True
    End If

    Dim targetElement = TryCast(provideTarget.TargetObject, DependencyObject)
    If targetElement Is Nothing Then
      Return True
    End If

    Return DesignerProperties.GetIsInDesignMode(targetElement)
  End Function

  ''' <summary>
  ''' A target that is not a FrameworkElement gives Nothing.
  ''' </summary>
  Private Function ResolveTargetObject(serviceProvider As IServiceProvider) As FrameworkElement
    Dim provideTarget =
      DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
    If provideTarget Is Nothing Then
      Return Nothing
    End If
    Return TryCast(provideTarget.TargetObject, FrameworkElement)
  End Function

  ''' <summary>
  ''' Example without a key: a TextBlock named title with its Text property sits inside a StackPanel
  ''' named panel, inside an unnamed Window with RootPath Main. The key grows from
  ''' titleTextBlock.Text to panelStackPanel.titleTextBlock.Text, and then to
  ''' Main.panelStackPanel.titleTextBlock.Text. With Key set to Greeting, the same tree gives
  ''' Main.Greeting.
  ''' </summary>
  Private Function ResolveKey(serviceProvider As IServiceProvider) As String
    Dim targetProperty As String = Nothing

    Dim designMode = IsInDesignMode(serviceProvider)
    Dim provideTarget =
      DirectCast(serviceProvider.GetService(GetType(IProvideValueTarget)), IProvideValueTarget)
    If provideTarget Is Nothing Then
      Return Nothing
    End If

    Dim targetObject = TryCast(provideTarget.TargetObject, FrameworkElement)
    If provideTarget.TargetProperty IsNot Nothing Then
      If provideTarget.TargetProperty.[GetType]().Equals(GetType(DependencyProperty)) Then
        targetProperty = (DirectCast(provideTarget.TargetProperty, DependencyProperty)).Name
      Else
        If TypeOf provideTarget.TargetProperty Is PropertyInfo Then
          targetProperty = (DirectCast(provideTarget.TargetProperty, PropertyInfo)).Name
        Else
          If TypeOf provideTarget.TargetProperty Is PropertyDescriptor Then
            targetProperty = (DirectCast(provideTarget.TargetProperty, PropertyDescriptor)).Name
          End If
        End If
      End If
    End If

    Dim builder = New StringBuilder()
    Dim currentObject As FrameworkElement = targetObject

    If String.IsNullOrEmpty(_key) Then
      If Not String.IsNullOrEmpty(targetProperty) Then
        builder.Insert(0, targetProperty)
      End If
      If currentObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(currentObject.Name) Then
        builder.Insert(0, ".")
      End If
      If currentObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(currentObject.Name) Then
        ' The type name is skipped when the element name already contains it, so okButton stays
        ' okButton rather than becoming okButtonButton.
        If Not currentObject.Name.Contains(currentObject.[GetType]().Name) Then
          builder.Insert(0, currentObject.[GetType]().Name)
        End If
        builder.Insert(0, currentObject.Name)
      End If
    Else
      builder.Insert(0, _key)
    End If

    While currentObject IsNot Nothing
      ' In design mode the key is returned before any RootPath lookup or ancestor names are added.
      If designMode Then
        Return builder.ToString()
      End If
      Dim rootPath As String = GetRootPath(currentObject)
      If Not String.IsNullOrEmpty(rootPath) Then
        ' A RootPath that already ends in a dot does not get a second one.
        If Not rootPath.EndsWith(".") Then
          builder.Insert(0, ".")
        End If
        builder.Insert(0, rootPath)
        Exit While
      End If
      ' Only logical parents that are FrameworkElements are followed; the walk ends at the first
      ' non-FrameworkElement or at the root, leaving the key without a prefix.
      currentObject = TryCast(currentObject.Parent, FrameworkElement)
      If String.IsNullOrEmpty(_key) Then
        If currentObject IsNot Nothing Then
          If Not String.IsNullOrEmpty(currentObject.Name) Then
            builder.Insert(0, ".")
            If Not currentObject.Name.Contains(currentObject.[GetType]().Name) Then
              builder.Insert(0, currentObject.[GetType]().Name)
            End If
            builder.Insert(0, currentObject.Name)
          End If
        End If
      End If
    End While

    Return builder.ToString()
  End Function
End Class
