Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Class to convert an integer to proper whitespace
''' </summary>
''' <remarks>This is left here for backwards compatibility until all compiled functions are removed from the Service Manager</remarks>
Public Class IntegerToWhiteSpaceConverter
    Implements IValueConverter

    ''' <summary>
    ''' Gets or sets the multiplier factor for the white spaces
    ''' </summary>
    ''' <value>Any integer number larger than 0</value>
    ''' <remarks></remarks>
    Public Property Multiplier() As Integer
        Get
            Return _multiplier
        End Get
        Set(ByVal value As Integer)
            _multiplier = Value
        End Set
    End Property
    ''' <summary>
    ''' By default each unit of the value gives one space.
    ''' </summary>
    Private _multiplier As Integer = 1

    ''' <summary>
    ''' Convert an integer value to a string with white spaces
    ''' </summary>
    ''' <param name="value">Incoming value</param>
    ''' <param name="targetType">Target type</param>
    ''' <param name="parameter">Parameters</param>
    ''' <param name="culture">Cultural information</param>
    ''' <returns>String of white spaces</returns>
    ''' <remarks></remarks>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' The value is scaled by Multiplier: a Multiplier of 4 and a value of 3 give 12
        ' spaces. CInt turns Nothing into 0, which gives an empty string.
        Dim width As Integer = Multiplier * CInt(value)

        'Prepare the white spaces
        Dim sb As New System.Text.StringBuilder

        ' A width of zero or less skips the loop and returns an empty string.
        For index = 0 To width - 1

            sb.Append(" ")

        Next

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Revert to the original type
    ''' </summary>
    ''' <param name="value">Incoming value</param>
    ''' <param name="targetType">Target type</param>
    ''' <param name="parameter">Parameters</param>
    ''' <param name="culture">Cultural information</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        'Define operation not allowed
        Return System.Windows.Data.Binding.DoNothing

    End Function

End Class
