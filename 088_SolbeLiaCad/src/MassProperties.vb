' Holds the mass, volume and surface area of a part or assembly in SI units, together with the
' document's mass, length and volume units and the same three values converted into those units.
' The constructor stores the SI values and the units, then computes each converted value once
' through the shared conversion functions, so every property afterwards just returns a read-only
' field. Each shared function multiplies the SI value by a fixed factor chosen by the unit,
' returns the value unchanged for Unknown, and throws ArgumentException for any enum value it does
' not list. WriteToDict copies the six numeric values into a dictionary under keys ending in
' @Material.
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' MassProperties class which implements the IMassProperties interface.
''' </summary>
Public Class MassProperties
    Implements IMassProperties

    ''' <summary>
    ''' Set only in the constructor; it selects the factor used by GetVolumeInDocumentUnit.
    ''' </summary>
    Private ReadOnly _volumeUnit As VolumeUnit
    ''' <summary>
    ''' Gets the document units of volume.
    ''' </summary>
    ''' <value>The document units of volume.</value>
    Public ReadOnly Property VolumeUnit As VolumeUnit Implements IMassProperties.VolumeUnit
        Get
            Return _volumeUnit
        End Get
    End Property

    ''' <summary>
    ''' Set only in the constructor; surface area is converted with this length unit, using the
    ''' square of its factor.
    ''' </summary>
    Private ReadOnly _lengthUnit As LengthUnit
    ''' <summary>
    ''' Document units of length.
    ''' </summary>
    ''' <value>The document units of length.</value>
    Public ReadOnly Property LengthUnit As LengthUnit Implements IMassProperties.LengthUnit
        Get
            Return _lengthUnit
        End Get
    End Property

    Private ReadOnly _massUnit As MassUnit
    ''' <summary>
    ''' Document units of mass.
    ''' </summary>
    ''' <value>The document units of mass.</value>
    Public ReadOnly Property MassUnit As MassUnit Implements IMassProperties.MassUnit
        Get
            Return _massUnit
        End Get
    End Property

    ''' <summary>
    ''' Stored exactly as passed to the constructor; nothing checks that it is really in kilograms
    ''' or that it is non-negative.
    ''' </summary>
    Private ReadOnly _mass As Double
    ''' <summary>
    ''' Gets the mass of the part or assembly in kilograms.
    ''' </summary>
    ''' <value>Returns the mass in kilograms.</value>
    Public ReadOnly Property Mass As Double Implements IMassProperties.Mass
        Get
            Return _mass
        End Get
    End Property

    Private ReadOnly _volume As Double
    ''' <summary>
    ''' Gets the volume of the part or assembly in cubic meters.
    ''' </summary>
    ''' <value>Returns the volume in cubic meters.</value>
    Public ReadOnly Property Volume As Double Implements IMassProperties.Volume
        Get
            Return _volume
        End Get
    End Property

    ''' <summary>
    ''' Surface area in square meters, stored as given.
    ''' </summary>
    Private ReadOnly _surfaceArea As Double
    Public ReadOnly Property SurfaceArea As Double Implements IMassProperties.SurfaceArea
        Get
            Return _surfaceArea
        End Get
    End Property

    ''' <summary>
    ''' Converted once at construction by GetMassInDocumentUnit; for example, 2.5 kg with
    ''' MassUnit.Gram gives 2500.
    ''' </summary>
    Private ReadOnly _massInDocumentUnit As Double
    Public ReadOnly Property MassInDocumentUnit As Double Implements IMassProperties.MassInDocumentUnit
        Get
            Return _massInDocumentUnit
        End Get
    End Property

    ''' <summary>
    ''' Converted once at construction; for example, 0.002 m³ with VolumeUnit.Liters gives 2.
    ''' </summary>
    Private ReadOnly _volumeInDocumentUnit As Double
    Public ReadOnly Property VolumeInDocumentUnit As Double Implements IMassProperties.VolumeInDocumentUnit
        Get
            Return _volumeInDocumentUnit
        End Get
    End Property

    ''' <summary>
    ''' Converted with the length unit, because there is no separate area unit; for example, 0.5 m²
    ''' with Millimeter gives 500000.
    ''' </summary>
    Private ReadOnly _surfaceAreaInDocumentUnit As Double
    Public ReadOnly Property SurfaceAreaInDocumentUnit As Double Implements IMassProperties.SurfaceAreaInDocumentUnit
        Get
            Return _surfaceAreaInDocumentUnit
        End Get
    End Property

    ''' <summary>
    ''' Creates a mass property with the mass, volume and surface area in SI units. The values in the 
    ''' units of the document are calculated from the given units.
    ''' </summary>
    ''' <param name="mass">Mass in kilograms.</param>
    ''' <param name="volume">Volume in cubic meters.</param>
    ''' <param name="surfaceArea">Surface area in square meters.</param>
    ''' <param name="massUnit">Unit of the mass.</param>
    ''' <param name="lengthUnit">Unit of the length.</param>
    ''' <param name="volumeUnit">Unit of the volume.</param>
    Public Sub New(mass As Double, volume As Double, surfaceArea As Double, massUnit As MassUnit, lengthUnit As LengthUnit, volumeUnit As VolumeUnit)
        ' The raw SI values and units are kept alongside the converted ones so callers can read
        ' either. The conversions below take the parameters, not the fields, so their order
        ' relative to these assignments does not matter.
        _mass = mass
        _volume = volume
        _surfaceArea = surfaceArea
        _massUnit = massUnit
        _lengthUnit = lengthUnit
        _volumeUnit = volumeUnit
        ' An enum value not listed in a conversion makes it throw ArgumentException here, so
        ' construction fails and no instance is created.
        _massInDocumentUnit = GetMassInDocumentUnit(mass, massUnit)
        _volumeInDocumentUnit = GetVolumeInDocumentUnit(volume, volumeUnit)
        _surfaceAreaInDocumentUnit = GetAreaInDocumentUnit(surfaceArea, lengthUnit)
    End Sub

    ''' <summary>
    ''' Multiplies kilograms by a per-unit factor; for example, 0.25 kg as Pounds gives 0.25 ×
    ''' 2.20462 = 0.551155.
    ''' </summary>
    Public Shared Function GetMassInDocumentUnit(massInKg As Double, unit As MassUnit) As Double
        Select Case unit
            Case MassUnit.Milligram
                Return massInKg * 1000000
            Case MassUnit.Gram
                Return massInKg * 1000
            Case MassUnit.Kilogram
                Return massInKg
            Case MassUnit.Pounds
                Return massInKg * 2.20462
            ' Unknown returns the kilogram value unchanged, so MassInDocumentUnit equals Mass when
            ' the document's unit is not known.
            Case MassUnit.Unknown
                Return massInKg
            ' Reached only for enum values not listed above, such as a value cast from an integer.
            Case Else
                Throw New ArgumentException("Invalid mass unit specified.")
        End Select
    End Function

    ''' <summary>
    ''' Converts meters to the given length unit with one multiplication; for example, 0.0254 m as
    ''' Inch gives about 1.0.
    ''' </summary>
    Public Shared Function GetLenthInDocumentUnit(lengthInMeters As Double, unit As LengthUnit) As Double
        Select Case unit
            Case LengthUnit.Centimeter
                Return lengthInMeters * 100
            Case LengthUnit.Foot
                Return lengthInMeters * 3.28084
            Case LengthUnit.Inch
                Return lengthInMeters * 39.3701
            Case LengthUnit.Meter
                Return lengthInMeters
            Case LengthUnit.Millimeter
                Return lengthInMeters * 1000
            Case LengthUnit.Angstrom
                Return lengthInMeters * 10000000000
            Case LengthUnit.Nanometer
                Return lengthInMeters * 1000000000
            Case LengthUnit.Micrometer
                Return lengthInMeters * 1000000
            Case LengthUnit.Mil
                Return lengthInMeters * 39370.1
            Case LengthUnit.MicroInch
                Return lengthInMeters * 39370000
            ' Unknown passes meters through unchanged, as the other conversions do.
            Case LengthUnit.Unknown
                Return lengthInMeters
            Case Else
                Throw New ArgumentException("Invalid length unit specified.")
        End Select
    End Function

    ''' <summary>
    ''' Each factor is the square of the matching length factor, because area scales with length
    ''' squared; for example, Centimeter uses 100 squared, which is 10000.
    ''' </summary>
    Public Shared Function GetAreaInDocumentUnit(areaInSquareMeters As Double, unit As LengthUnit) As Double
        Select Case unit
            Case LengthUnit.Centimeter
                Return areaInSquareMeters * 10000
            Case LengthUnit.Foot
                Return areaInSquareMeters * 10.7639
            Case LengthUnit.Inch
                Return areaInSquareMeters * 1550.0031
            Case LengthUnit.Meter
                Return areaInSquareMeters
            Case LengthUnit.Millimeter
                Return areaInSquareMeters * 1000000
            Case LengthUnit.Angstrom
                Return areaInSquareMeters * 1.0E+20
            Case LengthUnit.Nanometer
                Return areaInSquareMeters * 1.0E+18
            Case LengthUnit.Micrometer
                Return areaInSquareMeters * 1.0E+12
            Case LengthUnit.Mil
                ' The Mil factor is the Inch area factor times 1000 squared: 1550.0031 × 1,000,000
                ' = 1,550,003,100.
                Return areaInSquareMeters * 1550003100
            Case LengthUnit.MicroInch
                Return areaInSquareMeters * 1.5500031E+15
            Case LengthUnit.Unknown
                Return areaInSquareMeters
            Case Else
                Throw New ArgumentException("Invalid length unit specified.")
        End Select
    End Function

    ''' <summary>
    ''' Each volume unit has its own factor from cubic meters. Some liquid units share a factor with
    ''' a cubic unit: Milliliters and Centimeters3 both use 1,000,000, and Microliters and
    ''' Millimeters3 both use 1,000,000,000.
    ''' </summary>
    Public Shared Function GetVolumeInDocumentUnit(volumeInCubicMeters As Double, unit As VolumeUnit) As Double
        Select Case unit
            Case VolumeUnit.Angstroms3
                Return volumeInCubicMeters * 1.0E+30
            Case VolumeUnit.Nanometers3
                Return volumeInCubicMeters * 1.0E+27
            Case VolumeUnit.Microns3
                Return volumeInCubicMeters * 1.0E+18
            Case VolumeUnit.Millimeters3
                Return volumeInCubicMeters * 1000000000
            Case VolumeUnit.Centimeters3
                Return volumeInCubicMeters * 1000000
            Case VolumeUnit.Meters3
                Return volumeInCubicMeters
            Case VolumeUnit.Microinches3
                Return volumeInCubicMeters * 6.10237440947323E+22
            Case VolumeUnit.Mils3
                Return volumeInCubicMeters * 61023744094732.8
            Case VolumeUnit.Inches3
                Return volumeInCubicMeters * 61023.7440947328
            Case VolumeUnit.Feet3
                Return volumeInCubicMeters * 35.3147
            Case VolumeUnit.Microliters
                Return volumeInCubicMeters * 1000000000
            Case VolumeUnit.Milliliters
                Return volumeInCubicMeters * 1000000
            Case VolumeUnit.CentiLiters
                ' For example, 0.003 m³ as CentiLiters gives 300.
                Return volumeInCubicMeters * 100000
            Case VolumeUnit.DeciLiters
                Return volumeInCubicMeters * 10000
            Case VolumeUnit.Liters
                Return volumeInCubicMeters * 1000
            Case VolumeUnit.HectoLiters
                Return volumeInCubicMeters * 10
            Case VolumeUnit.USFluidOunce
                Return volumeInCubicMeters * 33814.0227
            Case VolumeUnit.USPints
                Return volumeInCubicMeters * 2113.376
            Case VolumeUnit.USGallons
                Return volumeInCubicMeters * 264.172
            Case VolumeUnit.IMPGallons
                Return volumeInCubicMeters * 219.969
            Case VolumeUnit.IMPCubicYards
                Return volumeInCubicMeters * 1.30795
            ' Unknown returns cubic meters unchanged.
            Case VolumeUnit.Unknown
                Return volumeInCubicMeters
            Case Else
                Throw New ArgumentException("Invalid volume unit specified.")
        End Select
    End Function

    ''' <summary>
    ''' Writes through the indexer, so existing keys are overwritten rather than raising a
    ''' duplicate-key error. Only the six numbers are written, not the units. A null dict throws
    ''' before any key is set.
    ''' </summary>
    Public Sub WriteToDict(dict As Dictionary(Of String, Object)) Implements IMassProperties.WriteToDict
        If dict Is Nothing Then Throw New ArgumentNullException("dict")
        ' The first three values are in SI units (kg, m³, m²). The three InDocumentUnit keys carry
        ' the converted values, whose units are not stored in the dictionary.
        dict("Mass@Material") = Mass
        dict("Volume@Material") = Volume
        dict("SurfaceArea@Material") = SurfaceArea
        dict("MassInDocumentUnit@Material") = MassInDocumentUnit
        dict("VolumeInDocumentUnit@Material") = VolumeInDocumentUnit
        dict("SurfaceAreaInDocumentUnit@Material") = SurfaceAreaInDocumentUnit
    End Sub
End Class
