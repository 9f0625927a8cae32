Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' Class to convert boolean values to any other type
''' </summary>
''' <typeparam name="T">Type to convert to</typeparam>
''' <remarks>This class will create an instance of the type to convert to, but handling of default values is very limited at this point</remarks>
Public Class TypedBooleanConverter(Of T)
    Inherits DependencyObject
    Implements IValueConverter

    ''' <summary>
    ''' Value to set when the boolean is true
    ''' </summary>
    ''' <value>The value when true.</value>
    ''' <remarks></remarks>
    Public Property ValueWhenTrue() As T
        Get
            Return _valueWhenTrue
        End Get
        Set(value As T)
            _valueWhenTrue = Value
        End Set
    End Property

    ''' <summary>
    ''' Until set, this holds the default of T: Nothing for reference types, or zero for value
    ''' types, which is Visible for Visibility.
    ''' </summary>
    Private _valueWhenTrue As T

    ''' <summary>
    '''  Value to set when the boolean is false
    ''' </summary>
    ''' <value>The value when false.</value>
    ''' <remarks></remarks>
    Public Property ValueWhenFalse() As T
        Get
            Return _valueWhenFalse
        End Get
        Set(value As T)
            _valueWhenFalse = Value
        End Set
    End Property

    Private _valueWhenFalse As T

    ''' <summary>
    ''' Convert a given value
    ''' </summary>
    ''' <param name="value">Incoming value</param>
    ''' <param name="targetType">Type to convert to</param>
    ''' <param name="parameter">Argument for the converter</param>
    ''' <param name="culture">Culture to use for converting</param>
    ''' <returns>An objeto of a type</returns>
    ''' <remarks></remarks>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' Convert and ConvertBack only delegate, so a derived converter can change either
        ' direction by overriding DoConvert or DoConvertBack while keeping the IValueConverter
        ' signatures.
        Return DoConvert(value, targetType, parameter, culture)

    End Function

    ''' <summary>
    ''' Revert from a target type to the original convertion type
    ''' </summary>
    ''' <param name="value">Incoming value</param>
    ''' <param name="targetType">Target type</param>
    ''' <param name="parameter">Conversion parameters</param>
    ''' <param name="culture">Cultural information</param>
    ''' <returns>An object</returns>
    ''' <remarks></remarks>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Return DoConvertBack(value, targetType, parameter, culture)

    End Function

    ''' <summary>
    ''' Perform the actual reverse conversion
    ''' </summary>
    ''' <param name="value">Incoming value</param>
    ''' <param name="targetType">Target type</param>
    ''' <param name="parameter">Conversion parameters</param>
    ''' <param name="culture">Cultural information</param>
    ''' <returns>An object</returns>
    ''' <remarks>This must be implemented in an inherited class for this class to work correctly</remarks>
    Protected Overridable Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Boolean

        ' Only ValueWhenTrue is compared, so any other value converts back to False, including
        ' ValueWhenFalse. The Nothing check guards the Equals call when T is a reference type
        ' left unset.
        If Not ValueWhenTrue Is Nothing Then
            If ValueWhenTrue.Equals(value) Then
                Return True
            End If
        End If

        Return False

    End Function


    ''' <summary>
    ''' Perform the actual conversion
    ''' </summary>
    ''' <param name="value">Incoming value</param>
    ''' <param name="targetType">Target type</param>
    ''' <param name="parameter">Conversion parameters</param>
    ''' <param name="culture">Cultural information</param>
    ''' <returns></returns>
    ''' <remarks>This must be implemented in an inherited class for this class to work correctly</remarks>
    Protected Overridable Function DoConvert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As T

        ' Only a boxed Boolean True selects ValueWhenTrue. Nothing, False or any other value,
        ' even the string "True", falls through to ValueWhenFalse.
        If (Not value Is Nothing AndAlso Object.Equals(value, True)) Then
            Return Me.ValueWhenTrue
        End If
        Return Me.ValueWhenFalse
    End Function

End Class
