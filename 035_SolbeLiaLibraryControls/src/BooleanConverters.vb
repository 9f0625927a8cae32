' Value converters that map Boolean binding sources to other values and back.
' TypedBooleanConverter holds the two target values in fields, and its Convert and ConvertBack
' hand off to overridable DoConvert and DoConvertBack. The string subclass overrides DoConvertBack
' to match text without regard to case. The Visibility and Double subclasses only fix the type
' argument, and BooleanValueInverterConverter stands apart, negating in both directions.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data


Public Class TypedBooleanConverter(Of T)
    Inherits DependencyObject
    Implements IValueConverter
#Region "Fields"
    Private _valueWhenTrue As T
    Private _valueWhenFalse As T
#End Region

#Region "Bindable properties"
    Public Property ValueWhenTrue() As T
        Get
            Return _valueWhenTrue
        End Get
        Set(ByVal value As T)
            _valueWhenTrue = value
        End Set
    End Property

    Public Property ValueWhenFalse() As T
        Get
            Return _valueWhenFalse
        End Get
        Set(ByVal value As T)
            _valueWhenFalse = value
        End Set
    End Property
#End Region

#Region "IValueConverter implementation"
    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return DoConvert(value, targetType, parameter, culture)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return DoConvertBack(value, targetType, parameter, culture)
    End Function
#End Region

    ''' <summary>
    ''' Back-conversion is True only when the value Equals ValueWhenTrue, with no type coercion; for
    ''' a value-type T the Nothing test always passes. With a Double converter whose ValueWhenTrue
    ''' is 1.0, a boxed 1.0 gives True, while 0.5 or an Integer 1 gives False.
    ''' </summary>
    Protected Overridable Function DoConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Boolean
        If ValueWhenTrue IsNot Nothing Then
            If ValueWhenTrue.Equals(value) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only a boxed Boolean True selects ValueWhenTrue; False, Nothing and non-Boolean values such
    ''' as the string "True" all give ValueWhenFalse.
    ''' </summary>
    Protected Overridable Function DoConvert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As T
        If value IsNot Nothing AndAlso Object.Equals(value, True) Then
            Return ValueWhenTrue
        Else
            Return ValueWhenFalse
        End If
    End Function
End Class


Public Class BooleanToStringConverter
    Inherits TypedBooleanConverter(Of String)
    ''' <summary>
    ''' Compares the value's text with ValueWhenTrue ignoring case under the current culture, so
    ''' "yes" matches "Yes"; Nothing is treated as empty text.
    ''' </summary>
    Protected Overrides Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Boolean
        Dim str As String = String.Empty
        If value IsNot Nothing Then
            str = value.ToString
        End If
        If ValueWhenTrue IsNot Nothing AndAlso String.Equals(ValueWhenTrue, str, StringComparison.CurrentCultureIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function
End Class

Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)
End Class

Public Class BooleanToDoubleConverter
    Inherits TypedBooleanConverter(Of Double)
End Class

Public Class BooleanValueInverterConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' CType throws when the value can't become a Boolean; Nothing becomes False, so it
        ' converts to True.
        Return Not CType(value, Boolean)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Not CType(value, Boolean)
    End Function
End Class
