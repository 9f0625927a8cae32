' Declares the unit enums and the mass-properties contract. IMassProperties gives mass, volume and
' surface area both as plain values and as InDocumentUnit values, names the units in use, and can
' write its values into a dictionary. In each unit enum Unknown is -1, while MassUnit.Pound and
' the Cubed names in VolumeUnit are aliases of existing values.
Imports SolbeLia.Interfaces.Application
Public Enum MassUnit
    Unknown = -1
    Milligram = 1
    Gram = 2
    Kilogram = 3
    Pounds = 4
    Pound = Pounds
End Enum

Public Enum VolumeUnit
    Unknown = -1
    Angstroms3 = 1
    Nanometers3 = 2
    Microns3 = 3
    Millimeters3 = 4
    Centimeters3 = 5
    Meters3 = 6
    Microinches3 = 7
    Mils3 = 8
    Inches3 = 9
    Feet3 = 10
    MicroLiters = 11
    MilliLiters = 12
    CentiLiters = 13
    DeciLiters = 14
    Liters = 15
    HectoLiters = 16
    USFluidOunce = 17
    USPints = 18
    USGallons = 19
    IMPGallons = 20
    IMPCubicYards = 21
    MillimeterCubed = Millimeters3
    CentimeterCubed = Centimeters3
    MeterCubed = Meters3
End Enum


Public Enum LengthUnit
    Unknown = -1
    ''' <summary>
    ''' Unlike MassUnit and VolumeUnit, LengthUnit starts its known units at 0.
    ''' </summary>
    Millimeter = 0
    Centimeter = 1
    Meter = 2
    Inch = 3
    Foot = 4
    FootInches = 5
    Angstrom = 6
    Nanometer = 7
    Micrometer = 8
    Mil = 9
    MicroInch = 10
End Enum
Public Interface IMassProperties

    ReadOnly Property Mass As Double
    ReadOnly Property MassInDocumentUnit As Double

    ReadOnly Property Volume As Double
    ReadOnly Property VolumeInDocumentUnit As Double

    ReadOnly Property SurfaceArea As Double
    ReadOnly Property SurfaceAreaInDocumentUnit As Double

    ReadOnly Property LengthUnit As LengthUnit

    ReadOnly Property MassUnit As MassUnit
    ReadOnly Property VolumeUnit As VolumeUnit

    Sub WriteToDict(ByVal dict As Dictionary(Of String, Object))
End Interface

''' <summary>
''' The numbers do not grow with size: Nano is 39 and Giga is 21, so compare members by name rather
''' than by number. None equals Unknown (0) and Unit equals Base (30).
''' </summary>
Public Enum SIMultiplier
    Unknown = 0
    Nano = 39
    Mikro = 36
    Milli = 33
    Centi = 32
    Deci = 31
    Base = 30
    Deca = 29
    Hehto = 28
    Kilo = 27
    Mega = 24
    Giga = 21
    None = Unknown
    Unit = Base
End Enum
