Imports CI = SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    ''' <summary> Represents an activity to convert a value into the
    ''' active area unit. </summary>
    <ActivityGroup("Interact with Documents"),
     Designer("SolbeLia.ObveVik.Activities.ConvertToUnitDesigner, SolbeLia.ObveVik.Activities")>
    Public Class ConvertToAreaUnit
        Inherits ConvertToUnit

        Protected Overrides Function GetUnitScale() As CI.UnitScale
            ' Area reads the document's linear unit; UnitConverter raises the factor to this
            ' scale's integer value.
            Return CI.UnitScale.AreaProperty
        End Function

    End Class
End Namespace
