''' <summary>
''' Unit scale kinds; each Property-named member is an alias of the plain one.
''' </summary>
Public Enum UnitScale
    Mass
    Linear
    Area
    Volume
    MassPropertyMass = Mass
    LinearProperty = Linear
    AreaProperty = Area
    MassPropertyVolume = Volume
End Enum
