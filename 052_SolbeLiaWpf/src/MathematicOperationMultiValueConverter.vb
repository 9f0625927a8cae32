Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Windows.Data

''' <summary>
''' Class extending the MultiValueConverter. By extending this class, you can
'''  achieve simple mathematic operations on following generic types:
'''      <list type="bullet">
'''           <item>Integer (Int32)</item>
'''           <item>Long (Int64)</item>
'''           <item>Byte</item>
'''           <item>Single</item>
'''           <item>Double</item>
'''           <item>Decimal</item>
'''      </list>
''' </summary>
''' <typeparam name="T">The type of the binding value and the calculated value</typeparam>
Public MustInherit Class MathematicOperationMultiValueConverter(Of T)
    Implements IMultiValueConverter

    ''' <summary>
    ''' When implemented in a derived class, will try to convert the given value into the generic type.
    ''' </summary>
    ''' <param name="value">The value to convert</param>
    ''' <param name="result">The result when the convertion was successful</param>
    ''' <returns>True when the convertion was successful, otherwise False.</returns>
    Protected MustOverride Function TryConvert(value As Object, ByRef result As T) As Boolean

    ''' <summary>
    ''' When implemented in a derived class, calculates the operation on the two operands.
    ''' </summary>
    ''' <param name="operand1">The first operand</param>
    ''' <param name="operand2">The second operand</param>
    ''' <param name="result">The result of the calculation</param>
    ''' <returns>True when the calculation was made successfully, otherwise False.</returns>
    Protected MustOverride Function DoOperation(operand1 As T, operand2 As T, ByRef result As T) As Boolean

    ''' <summary>
    ''' Folds the values left to right: total = op(op(v1, v2), v3). If values is empty or every
    ''' item is Nothing, this returns the default of T, which is 0 for the numeric types.
    ''' </summary>
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Dim total As T, value As T, calculatedValue As T

        ' Set to True once the first non-null value has become the starting total.
        Dim firstRun As Boolean = False

        For Each item As Object In values
            ' Nothing items are skipped entirely, not treated as zero.
            If Not item Is Nothing Then
                If Me.TryConvert(item, value) Then
                    If firstRun Then
                        If DoOperation(total, value, calculatedValue) Then
                            total = calculatedValue
                        Else
                            ' A failed operation aborts the whole result, so the target keeps
                            ' its current value.
                            Return Binding.DoNothing
                        End If
                    Else
                        total = value
                        firstRun = True
                    End If
                Else
                    ' A single value that cannot be converted also aborts and leaves the
                    ' target unchanged.
                    Return Binding.DoNothing
                End If
            End If
        Next

        ' Example with division: 100, Nothing, 4, 5 gives 100 / 4 = 25, then 25 / 5 = 5.
        Return total
    End Function

    ''' <summary>
    ''' Never writes back; every source gets Binding.DoNothing.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Dim values As New List(Of Object)

        For Each targetType As Type In targetTypes
            values.Add(Binding.DoNothing)
        Next

        Return values.ToArray()
    End Function
End Class
