' Turns a resource key bound as a string into translated text for WPF bindings. The shared Strings
' resource serves every converter instance, while each instance passes its own Path with the key
' to the translation lookup, so Strings must be assigned before bindings run for translations to
' appear.
Imports System
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application

<ValueConversion(GetType(String), GetType(String))> _
Public Class ResourceStringConverter
    Implements IValueConverter
    ''' <summary>
    ''' Shared by all instances; while it is unset, Convert passes keys through untranslated.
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

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        Dim key As String = TryCast(value, String)
        ' Non-string or null input yields Binding.DoNothing, so the target keeps its current
        ' value.
        If key Is Nothing Then
            Return Binding.DoNothing
        End If
        If Strings Is Nothing Then
            Return key
        End If
        Return DirectCast(Strings, ITranslationProvider).Translate(_path, key)
    End Function


    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
