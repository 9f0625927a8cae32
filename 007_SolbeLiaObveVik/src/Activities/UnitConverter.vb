' Rescales a value between two SI multipliers by a power of ConversionFactor for each step between
' their integer values.
Imports CI = SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities

    Public Class UnitConverter

        Public Property Scale As CI.UnitScale = CI.UnitScale.LinearProperty

        Public Property ConversionFactor As Integer = 10

        Public Function Convert(value As Double, from As CI.SIMultiplier, [to] As CI.SIMultiplier) As Double
            Dim scaleConversion As Integer = 1

            If Scale = CI.UnitScale.MassPropertyMass Or Scale = CI.UnitScale.LinearProperty Then
                ' becomes 1
                scaleConversion = 1
            Else
                scaleConversion = CInt(Scale)
            End If

            Dim value1 As Integer = CInt(from)
            Dim value2 As Integer = CInt([to])
            Dim diff As Integer = value2 - value1

            ' Linear and mass scales use the factor itself, and other scales raise it to the
            ' scale's integer value; for example, factor 10, linear scale, CInt(from) 2 and
            ' CInt(to) 5 multiply the value by 1000.
            Dim massPropertyConversion As Double = Math.Pow(ConversionFactor, scaleConversion)

            Return value * Math.Pow(massPropertyConversion, diff)
        End Function

    End Class
End Namespace
