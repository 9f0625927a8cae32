Imports System.Text

Imports System.Windows.Data
Imports System.Windows

Imports System.Globalization

Imports SolbeLia.Interfaces

Public Class IsEnabledConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            Dim Selection As SelectionType = CType(value, SelectionType)

            Dim ValueType As SelectionType = CType(0, SelectionType)

            Dim ValueType2 As Integer
            ' A missing or non-numeric parameter leaves 0, so only selections with no bits left
            ' after masking enable the control.
            Integer.TryParse(TryCast(parameter, String), ValueType2)

            ValueType = ValueType2

            Dim n As Integer = 95


            ' Any selection bit outside the mask n disables the control before the parameter is
            ' checked.
            If CInt((Not n) And Selection) > 0 Then
                Return False
            End If


            'remove extra bits (ie no selection is multi checks)
            Selection = (Selection And Not (&H3)) 'remove last two bits of all multiple Select values
            'if 1 bit is not one and other is 1 then return false
            If (CInt((ValueType Xor Selection) Or ValueType)) = ValueType Then
                ' (V Xor S) Or V equals V Or S, so this holds only when every remaining selection
                ' bit is also set in the parameter.
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' A value that can't convert to SelectionType disables the control.
            Return False
        End Try

    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
