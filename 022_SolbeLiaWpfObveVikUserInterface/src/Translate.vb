Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

''' <summary>
''' Represents a translated value.
''' </summary>
Public Class Translate
    Inherits DependencyObject

    ' Stores the underlying element on which to apply the translation markup
    Private _targetObject As FrameworkElement

    ' Stores the key to translate
    Private _Key As String

    ' Stores the default value for non-existent keys
    Private _DefaultValue As String


    ''' <summary>
    ''' Identifies the <see cref="Value" /> dependency property.
    ''' </summary>

    Public Shared ReadOnly ValueProperty As DependencyProperty = _
        DependencyProperty.Register(
            "Value",
            GetType(String),
            GetType(Translate),
            New FrameworkPropertyMetadata(
                Nothing
            ))

    ''' <summary>
    ''' Initializes a new instance of the Translate class.
    ''' </summary>
    ''' <param name="targetObject">The element to which the translation is applied.</param>
    ''' <param name="key">The name of the key to translate.</param>
    ''' <param name="defaultValue">The value to return if the key is not found.</param>

    Friend Sub New(
                   targetObject As FrameworkElement,
                   key As String,
                   defaultValue As String)
        _targetObject = targetObject
        _DefaultValue = defaultValue
        _Key = key

        ' The provider is resolved once per instance from the current Unity container, so later
        ' container changes do not reach existing translations.
        If Not IsInDesignMode Then
            _translationProvider = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
        End If

        ' Value is computed here, before any binding reads it.
        UpdateValue()

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the Translate class.
    ''' </summary>

    Public Sub New()

        If Not IsInDesignMode Then
            _translationProvider = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
        End If

        UpdateValue()

    End Sub

    ''' <summary>
    ''' Gets the target object for which the translation markup extension is applied.
    ''' </summary>

    Public ReadOnly Property TargetObject() As FrameworkElement
        Get
            Return _targetObject
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the translation key.
    ''' </summary>

    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
            UpdateValue()
        End Set
    End Property

    ''' <summary>
    ''' Keeps the last two dot-separated parts: "Props.HeaderGrid.Title.Text" gives "Title.Text"; a
    ''' key without a dot is returned whole.
    ''' </summary>
    Private ReadOnly Property ShortKey As String
        Get
            If _Key Is Nothing OrElse Not _Key.Contains(".") Then
                Return _Key
            End If
            Dim keys() As String = Key.Split(".")
            Dim lastIndex As Integer = keys.Count - 1
            Return $"{keys(lastIndex - 1)}.{keys(lastIndex)}"
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the default value to use in the event the key does not correspond
    ''' to a translated value.
    ''' </summary>

    Public Property DefaultValue() As String
        Get
            Return _DefaultValue
        End Get
        Set(value As String)
            _DefaultValue = value
            UpdateValue()
        End Set
    End Property

    Private WithEvents _translationProvider As ITranslationProvider
    ''' <summary>
    ''' Gets the string translation provider that is used to resolve
    ''' translations via its Translate members.
    ''' </summary>

    Public ReadOnly Property TranslationProvider() As ITranslationProvider
        Get
            Return _translationProvider
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value of the current translated property.
    ''' </summary>

    Public Property Value() As String
        Get
            Return CStr(GetValue(ValueProperty))
        End Get
        Set(value As String)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Private Sub UpdateValue()

        ' Calculate the value
        Dim generatedValue As String

        ' Without a provider the default value is shown, or the short key if there is none.
        If IsInDesignMode Or _translationProvider Is Nothing Then
            If String.IsNullOrEmpty(_DefaultValue) Then
                generatedValue = ShortKey
            Else
                generatedValue = _DefaultValue
            End If

        Else
            If String.IsNullOrEmpty(_DefaultValue) Then
                generatedValue = _translationProvider.Translate(_Key)
            Else
                generatedValue = _translationProvider.Translate(_Key, _DefaultValue)
            End If

            ' An empty translation falls back to the short key, so an untranslated label still
            ' shows a readable part of its key.
            If String.IsNullOrEmpty(generatedValue) Then
                generatedValue = ShortKey
            Else
                ' A leading "&" access-key marker becomes WPF's "_": "&Open" gives "_Open". Only
                ' the first character is changed.
                If generatedValue.StartsWith("&") Then
                    generatedValue = "_" + generatedValue.Substring(1)
                End If
            End If

        End If


        ' Set the value
        Value = generatedValue
    End Sub

    Private ReadOnly Property IsInDesignMode As Boolean
        Get
            ' From another thread the design-mode check runs through the dispatcher, since this
            ' object belongs to its creating thread.
            If Me.CheckAccess Then
                Return DesignerProperties.GetIsInDesignMode(If(_targetObject, CType(Me, DependencyObject)))
            Else
                Return Me.Dispatcher.Invoke(New System.Func(Of DependencyObject, Boolean)(AddressOf DesignerProperties.GetIsInDesignMode), If(TargetObject, CType(Me, DependencyObject)))
            End If
        End Get
    End Property

End Class
