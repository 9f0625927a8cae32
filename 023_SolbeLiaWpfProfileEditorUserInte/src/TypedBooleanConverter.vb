Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

''' <summary>
''' Represents a boolean converter which converts into types other than bool to be used for binding in WPF.
''' </summary>
''' <typeparam name="T">The type that the boolean is converted into.</typeparam>
Public Class TypedBooleanConverter(Of T)
    Inherits DependencyObject
    Implements IValueConverter

    Private _valueWhenTrue As T
    ''' <summary>
    ''' Value used when bool returns true.
    ''' </summary>
    Public Property ValueWhenTrue As T
        Get
            Return _valueWhenTrue
        End Get
        Set(ByVal value As T)
            _valueWhenTrue = value
        End Set
    End Property

    Private _valueWhenFalse As T
    ''' <summary>
    ''' Value used when bool returns false.
    ''' </summary>
    Public Property ValueWhenFalse As T
        Get
            Return _valueWhenFalse
        End Get
        Set(ByVal value As T)
            _valueWhenFalse = value
        End Set
    End Property

    ''' <summary>
    ''' Convert yields ValueWhenTrue only for a boxed Boolean True. Null, False and any other
    ''' type, including the string "True", give ValueWhenFalse.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return DoConvert(value, targetType, parameter, culture)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DoConvertBack(value, targetType, parameter, culture)
    End Function

    Protected Overridable Function DoConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Boolean
        ' ConvertBack reports True only when the incoming value equals ValueWhenTrue.
        ' ValueWhenFalse and any unrelated value both come back as False.
        If Not ValueWhenTrue Is Nothing AndAlso ValueWhenTrue.Equals(value) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Both directions are Overridable so a subclass can change how values are matched, as
    ''' BooleanToStringConverter does for text.
    ''' </summary>
    Protected Overridable Function DoConvert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As T
        If Not value Is Nothing AndAlso Equals(value, True) Then
            Return ValueWhenTrue
        End If
        Return ValueWhenFalse
    End Function

End Class
