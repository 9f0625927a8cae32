' Holds one translated string in the dependency property Value, so a WPF binding can follow it. It
' looks up Key through the add-in's StringResource and recomputes Value whenever Key or
' DefaultValue is set. In the designer, or when no provider is available, it falls back to
' DefaultValue or to the last two dot-separated segments of the key. TranslateExtension creates
' instances and binds target properties to Value.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Public Class Translate
    Inherits DependencyObject
    ' support WPF controls only
    Private _targetObject As FrameworkElement
    Private _key As String
    Private _defaultValue As String

    Private WithEvents _translationProvider As StringResource

    ''' <summary>
    ''' Registered with no change callback; UpdateValue writes it through SetValue, so a Binding
    ''' that has this object as Source is notified of each new translation.
    ''' </summary>
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(Translate), New FrameworkPropertyMetadata(CType(Nothing, PropertyChangedCallback)))

    ''' <summary>
    ''' _targetObject is set before IsInDesignMode is read, because it decides which object the
    ''' designer check runs on.
    ''' </summary>
    Friend Sub New(targetObject As FrameworkElement, key As String, defaultValue As String)
        Me._targetObject = targetObject
        Me._defaultValue = defaultValue
        Me._key = key
        If Not IsInDesignMode Then
            Me._translationProvider = ExcelAddin.Globals.ThisAddIn.StringResource
        End If
        Me.UpdateValue()
    End Sub

    ''' <summary>
    ''' With no target, the design check uses a fresh DependencyObject. Key and default stay null
    ''' until their setters run, and each setter recomputes Value.
    ''' </summary>
    Public Sub New()
        If Not IsInDesignMode Then
            Me._translationProvider = ExcelAddin.Globals.ThisAddIn.StringResource
        End If
        Me.UpdateValue()
    End Sub

    Public ReadOnly Property TargetObject As FrameworkElement
        Get
            Return _targetObject
        End Get
    End Property

    Public Property Key As String
        Get
            Return Me._key
        End Get
        Set(value As String)
            Me._key = value
            Me.UpdateValue()
        End Set
    End Property

    ''' <summary>
    ''' For "Window.OkButton.Content" this returns "OkButton.Content", and "Title" is returned
    ''' unchanged. The Contains check guarantees at least two parts, so the index before the last
    ''' part exists.
    ''' </summary>
    Private ReadOnly Property ShortKey As String
        Get
            If Me._key Is Nothing OrElse Not Me._key.Contains(".") Then
                Return Me._key
            End If
            Dim parts As String() = Me.Key.Split(New Char() {"."c})
            Dim indexLastPart As Integer = parts.Length - 1
            Return $"{parts(indexLastPart - 1)}.{parts(indexLastPart)}"
        End Get
    End Property

    Public Property DefaultValue As String
        Get
            Return Me._defaultValue
        End Get
        Set(value As String)
            Me._defaultValue = value
            Me.UpdateValue()
        End Set
    End Property

    Public ReadOnly Property TranslationProvider As StringResource
        Get
            Return Me._translationProvider
        End Get

    End Property

    Public Property Value As String
        Get
            Return CType(Me.GetValue(Translate.ValueProperty), String)
        End Get
        Set(value As String)
            Me.SetValue(Translate.ValueProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Without a provider, DefaultValue wins and ShortKey is the fallback. With a provider, the
    ''' provider's result wins, and DefaultValue is passed to it only when non-empty.
    ''' </summary>
    Private Sub UpdateValue()
        Dim translatedValue As String
        If Me.IsInDesignMode Or Me._translationProvider Is Nothing Then
            If String.IsNullOrEmpty(Me._defaultValue) Then
                translatedValue = ShortKey
            Else
                translatedValue = Me._defaultValue
            End If
        Else
            If String.IsNullOrEmpty(Me._defaultValue) Then
                translatedValue = Me._translationProvider.Translate(Me._key)
            Else
                translatedValue = Me._translationProvider.Translate(Me._key, Me._defaultValue)
            End If

            ' An empty translation falls back to ShortKey. A leading "&" becomes WPF's access-key
            ' marker "_", so "&Save" becomes "_Save".
            If String.IsNullOrEmpty(translatedValue) Then
                translatedValue = ShortKey
            ElseIf translatedValue.StartsWith("&") Then
                translatedValue = "_" + translatedValue.Substring(1)
            End If

        End If
        Me.Value = translatedValue
    End Sub

    Private ReadOnly Property IsInDesignMode As Boolean
        Get
            If _targetObject Is Nothing Then
                Return DesignerProperties.GetIsInDesignMode(New DependencyObject())
            End If
            Return DesignerProperties.GetIsInDesignMode(_targetObject)
        End Get
    End Property

End Class
