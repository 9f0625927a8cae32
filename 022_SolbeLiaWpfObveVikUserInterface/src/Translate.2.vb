Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Object that provides access to the translation for a specific <see cref="Key"/>.
''' </summary>
Public Class Translate
    Inherits DependencyObject

    ''' <summary>
    ''' Value that is holding the translation
    ''' </summary>
    Public Shared ReadOnly ValueProperty As _
        DependencyProperty = DependencyProperty.Register("Value",
                                                         GetType(String),
                                                         GetType(Translate),
                                                         New FrameworkPropertyMetadata(Nothing))

    Dim _targetObject As FrameworkElement
    Dim _key As String
    Dim _defaultValue As String

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="targetObject"></param>
    ''' <param name="key"></param>
    ''' <param name="defaultValue"></param>
    Friend Sub New(targetObject As FrameworkElement,
                   key As String,
                   defaultValue As String)

        ' The fields must be set before UpdateValue, because IsInDesignMode reads the target
        ' object.
        Me._targetObject = targetObject
        Me._defaultValue = defaultValue
        Me._key = key

        ' In design mode no provider is resolved, so the value falls back to the default value or
        ' the short key.
        If (Not IsInDesignMode) Then
            Me._translationProvider = Global.Microsoft.Practices.Unity.UnityContainerExtensions.Resolve(Of SolbeLia.Interfaces.Application.ITranslationProvider)(SolbeLia.EnterpriseLibrary.Unity.CurrentContainer)
        End If
        UpdateValue()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        If (Not IsInDesignMode) Then
            Me._translationProvider = Global.Microsoft.Practices.Unity.UnityContainerExtensions.Resolve(Of SolbeLia.Interfaces.Application.ITranslationProvider)(SolbeLia.EnterpriseLibrary.Unity.CurrentContainer)
        End If
        UpdateValue()
    End Sub

    ''' <summary>
    ''' Gets the TargetObject that is provided to retreive the current cultureinfo in case XmlLang is set on the control.
    ''' </summary>
    Public ReadOnly Property TargetObject As FrameworkElement
        Get
            Return _targetObject
        End Get
    End Property

    ''' <summary>
    ''' Gets/sets the key that identifies the translation.
    ''' </summary>
    Public Property Key As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
            UpdateValue()
        End Set
    End Property

    ''' <summary>
    ''' Keeps only the last two segments. For example, "Dialogs.Settings.okButton.Content" becomes
    ''' "okButton.Content". A key without a dot is returned whole.
    ''' </summary>
    Private ReadOnly Property ShortKey As String
        Get
            If _key Is Nothing OrElse _key.Contains(".") = False Then
                Return _key
            End If

            Dim keyParts = Key.Split("."c)
            Dim lastIndex = keyParts.Count() - 1
            Return String.Format("{0}.{1}",
                                  keyParts(lastIndex - 1),
                                  keyParts(lastIndex))
        End Get
    End Property

    ''' <summary>
    ''' Gets/sets the default value.
    ''' </summary>
    Public Property DefaultValue As String
        Get
            Return _defaultValue
        End Get
        Set(value As String)
            _defaultValue = value
            UpdateValue()
        End Set
    End Property

    Private WithEvents _translationProvider As ITranslationProvider
    ''' <summary>
    ''' Gets the translation provider that is used.
    ''' </summary>
    Public ReadOnly Property TranslationProvider As ITranslationProvider
        Get
            Return Me._translationProvider
        End Get
    End Property

    ''' <summary>
    ''' Gets the value for the translation.
    ''' </summary>
    Public Property Value As String
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(ByVal value As String)
            SetValue(ValueProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Updates <see cref="Value" /> usig the attached items.
    ''' </summary>
    Private Sub UpdateValue()
        Dim translation As String

        ' Without a provider, the default value is preferred, then the short key.
        If IsInDesignMode Or _translationProvider Is Nothing Then
            'Return key in designmode 
            If String.IsNullOrEmpty(_defaultValue) Then
                'Shortkey 
                translation = ShortKey
            Else
                'Or defaultvalue when provided
                translation = _defaultValue
            End If
        Else
            If String.IsNullOrEmpty(_defaultValue) Then
                translation = _translationProvider.Translate(_key)
            Else
                translation = _translationProvider.Translate(_key, _defaultValue)
            End If

            ' A missing translation shows the short key rather than an empty label.
            If String.IsNullOrEmpty(translation) Then
                translation = ShortKey
            Else
                'replace & with _
                If translation.StartsWith("&") Then
                    translation = "_" + translation.Substring(1)
                End If
            End If
        End If

        Me.Value = translation
    End Sub

    Private ReadOnly Property IsInDesignMode As Boolean
        Get
            ' A DependencyObject may only be read on its owning thread, so calls from other
            ' threads are marshalled through the Dispatcher.
            If Me.CheckAccess() Then
                Return DesignerProperties.GetIsInDesignMode(If(Me._targetObject, CType(Me, DependencyObject)))
            Else
                Return CBool(Me.Dispatcher.Invoke(New Func(Of DependencyObject, Boolean)(AddressOf DesignerProperties.GetIsInDesignMode), New Object() {If(Me.TargetObject, CType(Me, DependencyObject))}))
            End If
        End Get
    End Property

End Class
