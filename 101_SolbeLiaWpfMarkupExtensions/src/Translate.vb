Imports System
Imports System.ComponentModel
Imports System.Resources
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.Unity

Public Class Translate
    Inherits DependencyObject

    Private _targetObject As FrameworkElement
    Private _key As String
    Private _defaultValue As String

    ''' <summary>
    ''' This stays Nothing at design time, and UpdateValue then uses DefaultValue or ShortKey.
    ''' </summary>
    Private WithEvents _translationProvider As ITranslationProvider

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(Translate), New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Init a new instance of the <see cref="Translate"/> class.
    ''' </summary>
    Friend Sub New(targetObject As FrameworkElement, key As String, defaultValue As String)
        ' This must be assigned before the design-mode check below, which reads it.
        Me._targetObject = targetObject
        Me._defaultValue = defaultValue
        Me._key = key

        If (Not IsInDesignMode) Then
            Me._translationProvider = Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
        End If

        ' Value is filled immediately, so the design-time path can return it as a plain
        ' string.
        Me.UpdateValue()
    End Sub

    ''' <summary>
    ''' Init a new instance of the <see cref="Translate"/> class.
    ''' </summary>
    Public Sub New()
        If Not IsInDesignMode Then
            Me._translationProvider = Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
        End If

        Me.UpdateValue()
    End Sub

    ''' <summary>
    ''' Gets target object.
    ''' </summary>
    Public ReadOnly Property TargetObject() As FrameworkElement
        Get
            Return Me._targetObject
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets translation key/name.
    ''' </summary>
    Public Property Key() As String
        Get
            Return Me._key
        End Get
        Set(value As String)
            Me._key = value
            ' Changing the key or the default text recomputes Value at once.
            Me.UpdateValue()
        End Set
    End Property

    ''' <summary>
    ''' Gets shortened key. E. g. if actual key is 'view.ConfirmationMessageDlg.DeleteText' then short key is
    ''' 'ConfirmationMessageDlg.DeleteText' etc.
    ''' </summary>
    Private ReadOnly Property ShortKey() As String
        Get
            If Me._key Is Nothing OrElse Not Me._key.Contains(".") Then
                Return Me._key
            End If

            Dim keys As String() = _
                Key.Split("."c)

            ' l is the index of the last segment. A key with a single dot keeps both segments,
            ' so "okButton.Content" stays whole.
            Dim l As Integer = keys.Count() - 1
            Return String.Format("{0}.{1}", keys(l - 1), keys(l))
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets default translation (optional). It is used if the translation key does not exist in the translation
    ''' dictionary; if it is not set, <see cref="ShortKey"/> is used.
    ''' </summary>
    Public Property DefaultValue() As String
        Get
            Return Me._defaultValue
        End Get
        Set(value As String)
            Me._defaultValue = value
            Me.UpdateValue()
        End Set
    End Property


    ''' <summary>
    ''' Gets current translation provider.
    ''' </summary>
    Public ReadOnly Property TranslationProvider() As ITranslationProvider
        Get
            Return Me._translationProvider
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets translation result.
    ''' </summary>
    Public Property Value() As String
        Get
            Return CStr(GetValue(ValueProperty))
        End Get
        Set(value As String)
            SetValue(ValueProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Updates value of a <see cref="Value"/> property.
    ''' </summary>
    Private Sub UpdateValue()
        Dim updatedValue As String
        If IsInDesignMode Or Me._translationProvider Is Nothing Then
            'used during the design or if _translationProvider not found 
            If String.IsNullOrEmpty(Me._defaultValue) Then
                updatedValue = Me.ShortKey
            Else
                updatedValue = Me._defaultValue
            End If
        Else
            ' The two-argument overload is used only when a default text exists.
            If String.IsNullOrEmpty(Me._defaultValue) Then
                updatedValue = Me._translationProvider.Translate(Me._key)
            Else
                updatedValue = Me._translationProvider.Translate(Me._key, Me._defaultValue)

            End If

            ' An empty translation falls back to ShortKey, so the text is empty only if the
            ' key is.
            If String.IsNullOrEmpty(updatedValue) Then
                updatedValue = Me.ShortKey
            Else
                'handle translations coming from Context Menus
                If updatedValue.StartsWith("&") Then
                    updatedValue = "_" + updatedValue.Substring(1)
                End If
            End If
        End If
        Me.Value = updatedValue
    End Sub


    ''' <summary>
    ''' Gets value indicating if this is design mode.
    ''' </summary>
    Private ReadOnly Property IsInDesignMode() As Boolean
        Get
            ' Design mode is decided by the target element passed in, not by this object.
            If _targetObject Is Nothing Then
                Return System.ComponentModel.DesignerProperties.GetIsInDesignMode(New DependencyObject())
            End If
            Return System.ComponentModel.DesignerProperties.GetIsInDesignMode(_targetObject)
        End Get
    End Property
End Class
