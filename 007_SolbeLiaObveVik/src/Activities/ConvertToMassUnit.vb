Imports CI = SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary> Represents an activity to convert a value into the
    ''' active mass unit. </summary>
    <ActivityGroup("Interact with Documents"),
     Designer("SolbeLia.ObveVik.Activities.ConvertToUnitDesigner, SolbeLia.ObveVik.Activities")>
    Public Class ConvertToMassUnit
        Inherits ConvertToUnit

        Protected Overrides Function GetUnitScale() As CI.UnitScale
            ' The mass scale uses exponent 1, with the document's mass-property mass unit as the
            ' source unit.
            Return CI.UnitScale.MassPropertyMass
        End Function

    End Class
End Namespace
