Imports CI = SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary> Represents an activity to convert a value into the
    ''' active volume unit. </summary>
    <ActivityGroup("Interact with Documents"),
     Designer("SolbeLia.ObveVik.Activities.ConvertToUnitDesigner, SolbeLia.ObveVik.Activities")>
    Public Class ConvertToVolumeUnit
        Inherits ConvertToUnit

        Protected Overrides Function GetUnitScale() As CI.UnitScale
            Return CI.UnitScale.MassPropertyVolume
        End Function

    End Class
End Namespace
