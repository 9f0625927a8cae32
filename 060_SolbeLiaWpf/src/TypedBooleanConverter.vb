' Generic two-way mapping between a boolean and a pair of values of type T, set through
' ValueWhenTrue and ValueWhenFalse. Convert and ConvertBack hand off to overridable methods, so a
' subclass can change just the comparison, as the string variant does. The Visibility variant
' gives XAML a non-generic type it can create.
Imports System
Imports System.Globalization
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

' This can be used anytime you need to convert true / false to any specific value and back again.

Public Class TypedBooleanConverter(Of T)
    Inherits DependencyObject
    Implements IValueConverter
    Public Property ValueWhenTrue() As T
    Public Property ValueWhenFalse() As T

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        Return Me.DoConvert(value, targetType, parameter, culture)

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Return Me.DoConvertBack(value, targetType, parameter, culture)

    End Function

    ''' <summary>
    ''' Returns True only when the value equals ValueWhenTrue; anything else, including
    ''' ValueWhenFalse or an unrelated value, becomes False.
    ''' </summary>
    Protected Overridable Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Boolean

        If Not Me.ValueWhenTrue Is Nothing Then

            If Me.ValueWhenTrue.Equals(value) Then
                Return True
            End If

        End If
        Return False

    End Function

    Protected Overridable Function DoConvert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As T

        ' Only a boxed True counts here, so False, Nothing or a string such as "True" all yield
        ' ValueWhenFalse.
        If Not value Is Nothing AndAlso Object.Equals(value, True) Then
            Return Me.ValueWhenTrue
        End If
        Return Me.ValueWhenFalse

    End Function

End Class
Public Class BooleanToStringConverter
    Inherits TypedBooleanConverter(Of [String])


    ''' <summary>
    ''' Compares text without regard to case in the current culture, so with ValueWhenTrue set to
    ''' "Yes" an input of "yes" maps back to True. Nothing compares as the empty string.
    ''' </summary>
    Protected Overrides Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Boolean
        Dim stringvalue As String = String.Empty

        If Not value Is Nothing Then
            stringvalue = value.ToString
        End If

        If Not Me.ValueWhenTrue Is Nothing AndAlso [String].Equals(Me.ValueWhenTrue, stringvalue, StringComparison.CurrentCultureIgnoreCase) Then
            Return True
        End If
        Return False
    End Function
End Class
''' <summary>
''' Unset properties default to Visibility.Visible, the enum's zero value, so both properties must
''' be set for False to hide anything.
''' </summary>
Public Class BooleanToVisibilityConverter
    Inherits TypedBooleanConverter(Of Visibility)
End Class
