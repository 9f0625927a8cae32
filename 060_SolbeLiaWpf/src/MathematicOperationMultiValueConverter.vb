' Folds the values of a multi-binding left to right with a binary operation that a subclass
' supplies: TryConvert turns each value into T, and DoOperation combines the running result with
' it. With a division subclass, values 10, Nothing, "4", 2 give 10, then 2.5, then 1.25, because
' Nothing is skipped.
#Region " Imports "

Imports System.Windows.Data
Imports System.Collections.Generic
Imports System.Globalization

#End Region ' Imports


Public MustInherit Class MathematicOperationMultiValueConverter(Of T)

    Implements IMultiValueConverter


#Region " Methods "

    Protected MustOverride Function TryConvert(ByVal value As Object, ByRef result As T) As Boolean

    Protected MustOverride Function DoOperation(ByVal operand1 As T, ByVal operand2 As T, ByRef result As T) As Boolean

    ' IMultiValueConvert - Join
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        Dim operand1 As T = Nothing
        Dim operand2 As T = Nothing
        Dim result As T = Nothing
        Dim hasOperand1 As Boolean = False

        For Each value As Object In values

            If value Is Nothing Then Continue For

            If Me.TryConvert(value, operand2) Then

                If hasOperand1 Then

                    If Me.DoOperation(operand1, operand2, result) Then
                        operand1 = result
                    Else
                        ' A refused operation, such as division by zero, leaves the binding target
                        ' unchanged, as does a value that cannot be converted.
                        Return Binding.DoNothing
                    End If

                Else
                    operand1 = operand2
                    hasOperand1 = True
                End If

            Else

                Return Binding.DoNothing

            End If

        Next

        ' With no non-null values, the default of T is returned, e.g. 0 for Double.
        Return operand1

    End Function

    ' IMultiValueConvert - Split
    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack

        Dim result As New List(Of Object)

        For Each targetType As Type In targetTypes
            ' One DoNothing per source means the target never writes back.
            result.Add(Binding.DoNothing)
        Next

        Return result.ToArray

    End Function

#End Region ' Methods

End Class
