Imports CI = SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary> Represents an activity to convert a value into the
    ''' active length unit. </summary>
    <ActivityGroup("Interact with Documents"),
     Designer("SolbeLia.ObveVik.Activities.ConvertToUnitDesigner, SolbeLia.ObveVik.Activities")>
    Public Class ConvertToLengthUnit
        Inherits ConvertToUnit

        Protected Overrides Function GetUnitScale() As CI.UnitScale
            ' The linear scale makes UnitConverter use exponent 1, one power of ConversionFactor
            ' per multiplier step.
            Return CI.UnitScale.LinearProperty
        End Function

    End Class
End Namespace
