' Exposes a part's mass properties as parameters that the parameter framework reads and writes
' through the ReadValue and WriteValue overrides. Mass, SurfaceArea and Volume each fetch the same
' SolidWorks mass-property array, either for the open model or for a named configuration, and
' build a MassProperties object in document or metric units before taking one figure from it. Mass
' and OverrideMass change a MassProperty2 override object, and the change takes effect only once
' it is pushed back with SetOverrideOptions, scoped to all configurations or to the parameter's
' own one. Density skips mass properties and reads and writes a document user preference directly.
Imports System.Globalization
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Cad
Imports SolbeLia.Library
Imports SolbeLia.SolidWorks.Common
Imports Parameter = SolbeLia.Cad.Parameter
Imports IConfiguration = SolbeLia.Interfaces.Cad.IConfiguration

Namespace SolbeLia.SolidWorks.CadSession

    ''' <summary>
    ''' Reads the mass that SolidWorks computes and writes a user-supplied mass back as the override
    ''' value; the unit flag decides both the units reported on read and the conversion applied on
    ''' write.
    ''' </summary>
    Public Class Mass
        Inherits Parameter

#Region "Fields"

        ''' <summary>
        ''' Set at construction and fixed afterwards; when True, reads report in the document's
        ''' mass-property units and writes convert from the document's mass unit to kilograms.
        ''' </summary>
        Private _useDocumentUnit As Boolean

#End Region
#Region "Constructor(s)"

        Friend Sub New(ByVal paramInfo As IParameterInfo, ByVal paramConfiguration As IConfiguration, ByVal useDocUnit As Boolean)
            MyBase.New(paramInfo, paramConfiguration)
            _useDocumentUnit = useDocUnit
        End Sub

#End Region
#Region "Properties"

        Public ReadOnly Property UseDocumentUnit() As Boolean
            Get
                Return _useDocumentUnit
            End Get
        End Property

#End Region
#Region "Overrides"

        ''' <summary>
        ''' Returns ParameterValue.Empty when SolidWorks gives no mass data; otherwise the
        ''' expression is the current-culture text of the number, which WriteValue parses back with
        ''' the same culture.
        ''' </summary>
        Protected Overrides Function ReadValue() As ParameterValue
            Dim emptyData As ParameterValue = ParameterValue.Empty

            ' An empty name, whether from no configuration or from a configuration with an empty
            ' Name, selects the document-level call below.
            Dim configurationName As String = String.Empty
            If (Configuration IsNot Nothing) Then

                configurationName = Configuration.Name

            End If

            ' Both DirectCasts throw InvalidCastException if the feature's document or its context
            ' is not this session's implementation.
            Dim cadDocument As Document = DirectCast(Me.Info.Feature.Document, Document)
            Dim context As DocumentContext = DirectCast(cadDocument.Context, DocumentContext)

            Dim nativeDocument As ModelDoc2 = cadDocument.NativeDocument
            Dim massData As Array
            ' Without a configuration, the open model's own extension is queried; a configuration
            ' needs the application-level call, which takes the file path and the configuration
            ' name.
            If (String.IsNullOrEmpty(configurationName) = True) Then

                Dim status As Integer

                massData = nativeDocument.Extension.GetMassProperties2(0, status, False)

            Else
                ' SolidWorks manual: to get the mass properties of configurations, the configuration name must be specified.
                ' http://help.solidworks.com/2012/English/api/sldworksapi/SOLIDWORKS.Interop.sldworks~SOLIDWORKS.Interop.sldworks.ISldWorks~GetMassProperties2.html
                massData = context.SolidWorks.GetMassProperties2(cadDocument.FullPath, configurationName, 0)

            End If

            If (massData Is Nothing) Then

                ' Return a null value.
                Return emptyData

            End If

            ' Cast(Of Double) unboxes each element, so the array must hold Double values; an
            ' element of another type throws when it is read.
            Dim mp As IEnumerable(Of Double) = massData.Cast(Of Double)()

            ' Elements 3, 4 and 5 are read as length, area and volume; the MassProperties
            ' constructor below takes volume first, then length, then area.
            Dim length As Double = mp(3)
            Dim area As Double = mp(4)
            Dim volumeValue As Double = mp(5)

            Dim properties As MassProperties
            ' The three document unit getters are called only in this branch, so a metric read
            ' never consults the document's unit settings.
            If (_useDocumentUnit = True) Then

                Dim documentLengthUnit As LengthUnit = cadDocument.GetUnitMassPropMassLength()
                Dim documentMassUnit As MassUnit = cadDocument.GetUnitMassPropMass()
                Dim documentVolumeUnit As VolumeUnit = cadDocument.GetUnitMassPropMassVolume()

                properties = New MassProperties(volumeValue, length, area, documentMassUnit, documentLengthUnit, documentVolumeUnit)

            Else
                ' Metric.
                properties = New MassProperties(volumeValue, length, area, MassUnit.Kilogram, LengthUnit.Meter, VolumeUnit.Meters3)

            End If

            Dim result As New ParameterValue()
            ' MassInDocumentUnit is read in both branches; in the metric branch the units handed
            ' to MassProperties are kilogram, meter and cubic meter.
            result.Expression = properties.MassInDocumentUnit.ToString(CultureInfo.CurrentCulture)
            result.EvaluatedValue = properties.MassInDocumentUnit

            Return result

        End Function

        ''' <summary>
        ''' Parses the expression as a current-culture number, converts it to kilograms when
        ''' document units are in use, and stores it as the override mass value. The options are
        ''' then written back even when parsing fails, so the existing override is reapplied
        ''' unchanged.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal value As ParameterValue)
            Dim cadDocument As Document = DirectCast(Me.Info.Feature.Document, Document)
            Dim nativeDocument As ModelDoc2 = cadDocument.NativeDocument

            ' When no MassProperty2 can be created there is nothing to override, so the write is
            ' skipped without any error.
            Dim massProperty As MassProperty2 = DirectCast(nativeDocument.Extension.CreateMassProperty2(), MassProperty2)
            If (massProperty Is Nothing) = True Then
                Return
            End If
            Dim mpOverrideOptions As MassPropertyOverrideOptions = DirectCast(massProperty.GetOverrideOptions(), MassPropertyOverrideOptions)

            Dim massValue As Double
            ' NumberStyles.Float accepts a sign, a decimal point and an exponent but no thousands
            ' separators, so "1,250.5" in an English culture fails to parse and no mass value is
            ' set.
            If (Double.TryParse(value.Expression, NumberStyles.Float, CultureInfo.CurrentCulture, massValue) = True) Then
                ' The density could be set using the same unit as the document’s unit in which it is saved. 
                ' For instance, if the document uses the IPS unit, then the density needs to be slug/in^3. 
                ' But the API expects metric unit. This method doesn’t have mechanism to convert the value to metric. 
                ' Therefore, if the database uses the IPS unit, then by getting the density value from the database, 
                ' you must first convert this value to metric unit before using this method to set density value.
                ' http://help.solidworks.com/2012/English/api/sldworksapi/SolidWorks.Interop.sldworks~SolidWorks.Interop.sldworks.IMassPropertyOverrideOptions~OverrideMass.html
                If (_useDocumentUnit = True) Then

                    ' Only the mass unit preference matters here; the document's length and volume
                    ' units play no part in the conversion.
                    Dim massPropMass As swUnitsMassPropMass_e = CType(nativeDocument.GetUserPreferenceIntegerValue(swUserPreferenceIntegerValue_e.swUnitsMassPropMass), swUnitsMassPropMass_e)

                    ' Units not listed here pass through unconverted. Example: 2500 in grams
                    ' becomes 2500 / 1000 = 2.5, and 2500000 in milligrams becomes 2500000 /
                    ' 1000000 = 2.5.
                    Select Case massPropMass

                        Case swUnitsMassPropMass_e.swUnitsMassPropMass_Pounds
                            massValue = (massValue / Common.Constants.PoundsPerKg)
                            Exit Select
                        Case swUnitsMassPropMass_e.swUnitsMassPropMass_Grams
                            massValue = (massValue / 1000)
                            Exit Select
                        Case swUnitsMassPropMass_e.swUnitsMassPropMass_Milligrams
                            massValue = (massValue / 1000000)
                            Exit Select
                    End Select

                End If
                ' This sets only the value; OverrideMass is the parameter that switches the
                ' override flag on or off.
                mpOverrideOptions.SetOverrideMassValue(massValue)

            End If

            ' With no configuration the options apply to every configuration; otherwise they apply
            ' only to the parameter's configuration, passed as a one-element name array.
            If (Configuration Is Nothing) = True Then

                massProperty.SetOverrideOptions(mpOverrideOptions, swInConfigurationOpts_e.swAllConfiguration, Nothing)

            Else

                Dim configs As String() = New String() {Me.Configuration.Name}
                massProperty.SetOverrideOptions(mpOverrideOptions, swInConfigurationOpts_e.swSpecifyConfiguration, configs)

            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Reads the surface area from the same mass-property data that Mass uses; writes are accepted
    ''' but change nothing.
    ''' </summary>
    Public Class SurfaceArea
        Inherits Parameter

#Region "Fields"

        ''' <summary>
        ''' When True, the area is reported in the document's mass-property units; otherwise
        ''' meter-based units are passed to MassProperties.
        ''' </summary>
        Private _useDocumentUnit As Boolean

#End Region
#Region "Constructor(s)"

        Friend Sub New(ByVal paramInfo As IParameterInfo, ByVal paramConfiguration As IConfiguration, ByVal useDocUnit As Boolean)
            MyBase.New(paramInfo, paramConfiguration)
            _useDocumentUnit = useDocUnit
        End Sub

#End Region
#Region "Properties"

        Public ReadOnly Property UseDocumentUnit() As Boolean
            Get
                Return _useDocumentUnit
            End Get
        End Property

#End Region
#Region "Overrides"

        ''' <summary>
        ''' Same lookup as Mass.ReadValue; only the figure taken from MassProperties differs,
        ''' SurfaceAreaInDocumentUnit instead of the mass.
        ''' </summary>
        Protected Overrides Function ReadValue() As ParameterValue
            Dim emptyData As ParameterValue = ParameterValue.Empty

            Dim configurationName As String = String.Empty
            If (Configuration IsNot Nothing) Then

                configurationName = Configuration.Name

            End If

            Dim cadDocument As Document = DirectCast(Me.Info.Feature.Document, Document)
            Dim context As DocumentContext = DirectCast(cadDocument.Context, DocumentContext)

            Dim nativeDocument As ModelDoc2 = cadDocument.NativeDocument
            Dim massData As Array
            If (String.IsNullOrEmpty(configurationName) = True) Then

                Dim status As Integer

                massData = nativeDocument.Extension.GetMassProperties2(0, status, False)

            Else
                ' SolidWorks manual: to get the mass properties of configurations, the configuration name must be specified.
                ' http://help.solidworks.com/2012/English/api/sldworksapi/SOLIDWORKS.Interop.sldworks~SOLIDWORKS.Interop.sldworks.ISldWorks~GetMassProperties2.html
                massData = context.SolidWorks.GetMassProperties2(cadDocument.FullPath, configurationName, 0)

            End If

            If (massData Is Nothing) Then

                ' Return a null value.
                Return emptyData

            End If

            ' The same three elements as in Mass are passed in the same order, with element 4
            ' feeding the area argument.
            Dim mp As IEnumerable(Of Double) = massData.Cast(Of Double)()

            Dim length As Double = mp(3)
            Dim area As Double = mp(4)
            Dim volumeValue As Double = mp(5)

            Dim properties As MassProperties
            If (_useDocumentUnit = True) Then

                Dim documentLengthUnit As LengthUnit = cadDocument.GetUnitMassPropMassLength()
                Dim documentMassUnit As MassUnit = cadDocument.GetUnitMassPropMass()
                Dim documentVolumeUnit As VolumeUnit = cadDocument.GetUnitMassPropMassVolume()

                properties = New MassProperties(volumeValue, length, area, documentMassUnit, documentLengthUnit, documentVolumeUnit)

            Else
                ' Metric.
                properties = New MassProperties(volumeValue, length, area, MassUnit.Kilogram, LengthUnit.Meter, VolumeUnit.Meters3)

            End If

            Dim result As New ParameterValue()
            ' Formatted with the current culture, so the text differs by locale, for example 0.5
            ' against 0,5.
            result.Expression = properties.SurfaceAreaInDocumentUnit.ToString(CultureInfo.CurrentCulture)
            result.EvaluatedValue = properties.SurfaceAreaInDocumentUnit

            Return result

        End Function

        ''' <summary>
        ''' Writes are discarded, so setting this parameter leaves the model unchanged.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal value As ParameterValue)

            ' Nothing to do.

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Works like SurfaceArea but exposes VolumeInDocumentUnit; writes are ignored.
    ''' </summary>
    Public Class Volume
        Inherits Parameter

#Region "Fields"

        ''' <summary>
        ''' When True, volume is reported in the unit returned by GetUnitMassPropMassVolume;
        ''' otherwise cubic meters are passed in.
        ''' </summary>
        Private _useDocumentUnit As Boolean

#End Region
#Region "Constructor(s)"

        Friend Sub New(ByVal paramInfo As IParameterInfo, ByVal paramConfiguration As IConfiguration, ByVal useDocUnit As Boolean)
            MyBase.New(paramInfo, paramConfiguration)
            _useDocumentUnit = useDocUnit
        End Sub

#End Region
#Region "Properties"

        Public ReadOnly Property UseDocumentUnit() As Boolean
            Get
                Return _useDocumentUnit
            End Get
        End Property

#End Region
#Region "Overrides"

        ''' <summary>
        ''' Returns Empty when SolidWorks gives no array; a non-empty configuration name selects the
        ''' application-level call by file path, as in Mass.
        ''' </summary>
        Protected Overrides Function ReadValue() As ParameterValue
            Dim emptyData As ParameterValue = ParameterValue.Empty

            Dim configurationName As String = String.Empty
            If (Configuration IsNot Nothing) Then

                configurationName = Configuration.Name

            End If

            Dim cadDocument As Document = DirectCast(Me.Info.Feature.Document, Document)
            Dim context As DocumentContext = DirectCast(cadDocument.Context, DocumentContext)

            Dim nativeDocument As ModelDoc2 = cadDocument.NativeDocument
            Dim massData As Array
            If (String.IsNullOrEmpty(configurationName) = True) Then

                Dim status As Integer

                massData = nativeDocument.Extension.GetMassProperties2(0, status, False)

            Else
                ' SolidWorks manual: to get the mass properties of configurations, the configuration name must be specified.
                ' http://help.solidworks.com/2012/English/api/sldworksapi/SOLIDWORKS.Interop.sldworks~SOLIDWORKS.Interop.sldworks.ISldWorks~GetMassProperties2.html
                massData = context.SolidWorks.GetMassProperties2(cadDocument.FullPath, configurationName, 0)

            End If

            If (massData Is Nothing) Then

                ' Return a null value.
                Return emptyData

            End If

            Dim mp As IEnumerable(Of Double) = massData.Cast(Of Double)()

            Dim length As Double = mp(3)
            Dim area As Double = mp(4)
            Dim volumeValue As Double = mp(5)

            Dim properties As MassProperties
            If (_useDocumentUnit = True) Then

                Dim documentLengthUnit As LengthUnit = cadDocument.GetUnitMassPropMassLength()
                Dim documentMassUnit As MassUnit = cadDocument.GetUnitMassPropMass()
                Dim documentVolumeUnit As VolumeUnit = cadDocument.GetUnitMassPropMassVolume()

                properties = New MassProperties(volumeValue, length, area, documentMassUnit, documentLengthUnit, documentVolumeUnit)

            Else
                ' Metric.
                properties = New MassProperties(volumeValue, length, area, MassUnit.Kilogram, LengthUnit.Meter, VolumeUnit.Meters3)

            End If

            Dim result As New ParameterValue()
            ' Because the expression is current-culture text, any consumer that parses it must use
            ' the same culture.
            result.Expression = properties.VolumeInDocumentUnit.ToString(CultureInfo.CurrentCulture)
            result.EvaluatedValue = properties.VolumeInDocumentUnit

            Return result

        End Function

        Protected Overrides Sub WriteValue(ByVal value As ParameterValue)

            ' Nothing to do.

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Exposes the on/off state of the mass override as a Boolean parameter, alongside Mass, which
    ''' writes the override mass value.
    ''' </summary>
    Public Class OverrideMass
        Inherits Parameter

#Region "Fields"

        Private _useDocumentUnit As Boolean

#End Region
#Region "Constructor(s)"

        Friend Sub New(ByVal paramInfo As IParameterInfo, ByVal paramConfiguration As IConfiguration, ByVal useDocUnit As Boolean)
            MyBase.New(paramInfo, paramConfiguration)
            _useDocumentUnit = useDocUnit
        End Sub

#End Region
#Region "Properties"

        Public ReadOnly Property UseDocumentUnit() As Boolean
            Get
                Return _useDocumentUnit
            End Get
        End Property

#End Region
#Region "Overrides"

        ''' <summary>
        ''' Reports False when no MassProperty2 can be created, otherwise the current OverrideMass
        ''' flag; with the invariant culture the expression is "True" or "False".
        ''' </summary>
        Protected Overrides Function ReadValue() As ParameterValue

            Dim cadDocument As Document = DirectCast(Me.Info.Feature.Document, Document)
            Dim nativeDocument As ModelDoc2 = cadDocument.NativeDocument

            Dim invariant As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
            Dim result As ParameterValue = ParameterValue.Empty

            Dim massProperty As MassProperty2 = nativeDocument.Extension.CreateMassProperty2
            If (massProperty Is Nothing) = True Then

                result.Expression = False.ToString(invariant)
                result.EvaluatedValue = False

            Else

                Dim mpOverrideOptions As MassPropertyOverrideOptions = massProperty.GetOverrideOptions()

                result.Expression = mpOverrideOptions.OverrideMass.ToString(invariant)
                result.EvaluatedValue = mpOverrideOptions.OverrideMass

            End If
            Return result

        End Function

        ''' <summary>
        ''' An Empty value turns the override off, a parsable Boolean sets it, and any other text
        ''' keeps the current flag. Whenever a MassProperty2 exists, the options are written back
        ''' afterwards.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal value As ParameterValue)

            Dim cadDocument As Document = DirectCast(Me.Info.Feature.Document, Document)
            Dim nativeDocument As ModelDoc2 = cadDocument.NativeDocument

            Dim massProperty As MassProperty2 = nativeDocument.Extension.CreateMassProperty2
            If (massProperty Is Nothing) = False Then

                Dim mpOverrideOptions As MassPropertyOverrideOptions = massProperty.GetOverrideOptions()

                ' Object.Equals compares against ParameterValue.Empty using that type's own
                ' equality.
                If (Object.Equals(value, ParameterValue.Empty) = True) Then

                    mpOverrideOptions.OverrideMass = False

                Else

                    Dim overrideValue As Boolean = False
                    ' Boolean.TryParse ignores case and surrounding white space, so " true " is
                    ' accepted while "1" or "yes" is not.
                    If (Boolean.TryParse(value.Expression, overrideValue) = True) Then

                        mpOverrideOptions.OverrideMass = overrideValue

                    Else

                        ' Stay with current value.

                    End If

                End If
                ' Important, without it the Override User Setting cannot be changed using an expression.
                If (Me.Configuration Is Nothing) = True Then

                    massProperty.SetOverrideOptions(mpOverrideOptions, swInConfigurationOpts_e.swAllConfiguration, Nothing)

                Else

                    Dim configs As String() = New String() {Me.Configuration.Name}
                    massProperty.SetOverrideOptions(mpOverrideOptions, swInConfigurationOpts_e.swSpecifyConfiguration, configs)

                End If

            End If

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Density parameter of a part. It reads and writes the document's material density setting,
    ''' the one SetDensityCommandImplementation writes, in metric units for the whole document.
    ''' </summary>
    Public Class Density
        Inherits Parameter

#Region "Constructor(s)"

        ''' <summary>
        ''' Unlike the other mass parameters it takes no unit flag; the value goes to and from the
        ''' document preference with no conversion.
        ''' </summary>
        Friend Sub New(ByVal paramInfo As IParameterInfo, ByVal paramConfiguration As IConfiguration)
            MyBase.New(paramInfo, paramConfiguration)
        End Sub

#End Region
#Region "Overrides"

        ''' <summary>
        ''' Reads a document-wide preference, so the parameter's configuration plays no part and
        ''' every configuration reports the same density.
        ''' </summary>
        Protected Overrides Function ReadValue() As ParameterValue
            Dim cadDocument As Document = DirectCast(Me.Info.Feature.Document, Document)
            Dim nativeDocument As ModelDoc2 = cadDocument.NativeDocument

            Dim densityValue As Double = nativeDocument.GetUserPreferenceDoubleValue(swUserPreferenceDoubleValue_e.swMaterialPropertyDensity)

            Dim result As New ParameterValue()
            ' Current-culture text, matching the culture WriteValue parses with.
            result.Expression = densityValue.ToString(CultureInfo.CurrentCulture)
            result.EvaluatedValue = densityValue

            Return result
        End Function

        ''' <summary>
        ''' An expression that does not parse as a number leaves the density unchanged.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal value As ParameterValue)
            Dim cadDocument As Document = DirectCast(Me.Info.Feature.Document, Document)
            Dim nativeDocument As ModelDoc2 = cadDocument.NativeDocument

            Dim densityValue As Double
            ' NumberStyles.Float allows an exponent such as 7.85E3 but no thousands separators.
            If (Double.TryParse(value.Expression, NumberStyles.Float, CultureInfo.CurrentCulture, densityValue) = True) Then
                nativeDocument.SetUserPreferenceDoubleValue(swUserPreferenceDoubleValue_e.swMaterialPropertyDensity, densityValue)
            End If
        End Sub

#End Region

    End Class

End Namespace
