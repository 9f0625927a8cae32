' Markup extension for XAML that holds a shared Strings resource plus per-use Path and
' DefaultValue settings.
Imports System
Imports System.Windows
Imports System.Windows.Markup
Imports SolbeLia.Interfaces.Application

<MarkupExtensionReturnType(GetType(String))> _
Public Class ResourceStringExtension
    Inherits MarkupExtension
    ''' <summary>
    ''' Shared by every instance of this extension and separate from the field of the same name on
    ''' ResourceStringConverter, so each must be assigned on its own.
    ''' </summary>
    Private Shared _strings As StringResource
    Public Shared Property Strings() As StringResource
        Get
            Return _strings
        End Get
        Set(value As StringResource)
            _strings = value
        End Set
    End Property
    Private _path As String
    Public Property Path() As String
        Get
            Return _path
        End Get
        Set(value As String)
            _path = value
        End Set
    End Property
    Private _defaultValue As String
    Public Property DefaultValue() As String
        Get
            Return _defaultValue
        End Get
        Set(value As String)
            _defaultValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing, so the target property receives no value whatever Path and DefaultValue
    ''' hold.
    ''' </summary>
    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Nothing
    End Function
End Class
