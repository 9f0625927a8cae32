' Exposes a translated string as the bindable Value dependency property, and recomputes it
' whenever the key or the default text changes. The text comes from the translation service
' resolved from the current dependency container. In the designer, or when no service is resolved,
' the default text is shown instead, or else the last two dot-separated segments of the key. A
' leading ampersand in translated text is turned into an underscore. The internal constructor
' records the element whose designer state is checked. The public constructor has no element, so
' the object checks its own designer state.
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

Public Class Translate
    Inherits DependencyObject

    Private _targetObject As FrameworkElement
    Private _key As String
    Private _defaultValue As String
    ''' <summary>
    ''' Stays Nothing in design mode, which sends UpdateValue down its fallback path.
    ''' </summary>
    Private WithEvents _translationProvider As ITranslationProvider

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(Translate), New FrameworkPropertyMetadata())

    ''' <summary>
    ''' The fields are assigned before the design-mode check because IsInDesignMode reads the target
    ''' object.
    ''' </summary>
    Friend Sub New(targetObject As FrameworkElement, key As String, defaultValue As String)
        _targetObject = targetObject
        _defaultValue = defaultValue
        _key = key

        If Not IsInDesignMode Then
            _translationProvider = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
        End If

        UpdateValue()
    End Sub

    ''' <summary>
    ''' Key and DefaultValue are still empty here. In design mode, or without a service, this first
    ''' UpdateValue therefore sets Value to Nothing until a setter runs.
    ''' </summary>
    Public Sub New()
        If Not IsInDesignMode Then
            _translationProvider = SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
        End If

        UpdateValue()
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
        Set(value As String)
            _key = value
            UpdateValue()
        End Set
    End Property

    ''' <summary>
    ''' Example: "Menu.File.Open" yields "File.Open". A key without a dot, or Nothing, is returned
    ''' unchanged.
    ''' </summary>
    Private ReadOnly Property ShortKey As String
        Get
            If _key Is Nothing OrElse Not _key.Contains(".") Then Return _key

            Dim keyItems As String() = Key.Split("."c)
            Dim lastIndex As Integer = keyItems.Count() - 1
            Return String.Format("{0}.{1}", keyItems(lastIndex - 1), keyItems(lastIndex))
        End Get
    End Property

    Public Property DefaultValue As String
        Get
            Return _defaultValue
        End Get
        Set(value As String)
            _defaultValue = value
            UpdateValue()
        End Set
    End Property

    Public ReadOnly Property TranslationProvider As ITranslationProvider
        Get
            Return _translationProvider
        End Get
    End Property

    Public Property Value As String
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(value As String)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Private Sub UpdateValue()
        Dim newValue As String

        ' Fallback order: the default text first, then the short key.
        If (IsInDesignMode Or _translationProvider Is Nothing) Then
            If String.IsNullOrEmpty(_defaultValue) Then
                newValue = ShortKey
            Else
                newValue = _defaultValue
            End If
        Else
            If (String.IsNullOrEmpty(_defaultValue)) Then
                newValue = _translationProvider.Translate(_key)
            Else
                newValue = _translationProvider.Translate(_key, _defaultValue)
            End If

            ' An empty translation falls back to the short key. The default text is not tried
            ' again here.
            If String.IsNullOrEmpty(newValue) Then
                newValue = ShortKey
            Else
                ' Turns a leading ampersand access-key marker into the underscore that WPF uses
                ' for access keys, so "&Open" becomes "_Open". Only the first character is
                ' examined.
                If newValue.StartsWith("&") Then newValue = "_" & newValue.Substring(1)
            End If
        End If

        Value = newValue
    End Sub

    Private ReadOnly Property IsInDesignMode As Boolean
        Get
            ' On the owning thread the designer flag is read directly. From another thread the
            ' read is marshalled through the Dispatcher and blocks until it finishes. The target
            ' element is checked when present, otherwise this object.
            If CheckAccess() Then
                Return DesignerProperties.GetIsInDesignMode(If(CType(_targetObject, DependencyObject), Me))
            End If
            Return Dispatcher.Invoke(New Func(Of DependencyObject, Boolean)(AddressOf DesignerProperties.GetIsInDesignMode), If(CType(TargetObject, DependencyObject), Me))
        End Get
    End Property
End Class
