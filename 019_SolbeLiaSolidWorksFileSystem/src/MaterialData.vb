' Exposes mass properties and document settings of a Document Manager document as feature
' parameters. MaterialData lists mass-property parameter names, and CreateParameter turns a name
' into a Mass, SurfaceArea or Volume parameter. Each of these reads the native configuration's
' mass-property array when its value is read, then wraps the numbers in a MassProperties object.
' DocumentSettings leaves listing and creating parameters to one SettingFactory shared by all
' instances; that factory is configured once to build enum, integer or boolean setting parameters.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' Pseudo-feature whose parameters are the document's mass properties; it creates parameters from
''' names and holds no values of its own.
''' </summary>
Public Class MaterialData
    Inherits Feature

    Friend Sub New(parent As Document)
        MyBase.New(parent)
    End Sub

    Friend Sub New(parent As SolbeLia.Cad.Feature)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' A new dictionary is built on each call and returned read-only, so callers cannot add or
    ''' remove entries.
    ''' </summary>
    Public Overrides Function GetParameters() As System.Collections.Generic.IDictionary(Of String, Interfaces.Cad.IParameterInfo)
        Dim parameterInfoDictionary As New ParameterInfoDictionary(Me)
        ' Density is listed only for part documents; the other names are listed for every document
        ' type.
        If Document.Type = DocumentType.Part Then
            parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "Density"))
        End If
        parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "Mass"))
        parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "FixedMass"))
        parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "MassInDocumentUnit"))
        parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "FixedMassInDocumentUnit"))
        parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "SurfaceArea"))
        parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "SurfaceAreaInDocumentUnit"))
        parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "Volume"))
        parameterInfoDictionary.Add(New SolbeLia.Cad.ParameterInfo(Me, ParameterType.MassProperty, "VolumeInDocumentUnit"))
        Return New SolbeLia.Library.ReadOnlyDictionary(Of String, IParameterInfo)(parameterInfoDictionary)
    End Function

    ''' <summary>
    ''' Matches on the lower-cased name, so "Mass", "MASS" and "mass" all give the same parameter;
    ''' the InDocumentUnit variants differ only by passing True for useDocumentUnit.
    ''' </summary>
    Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter
        Select Case parameterInfo.ParameterType
            Case ParameterType.MassProperty
                Dim parameterName As String = parameterInfo.Name.ToLowerInvariant()
                Select Case parameterName
                    Case "mass"
                        Return New Mass(parameterInfo, configuration, False)
                    Case "massindocumentunit"
                        Return New Mass(parameterInfo, configuration, True)
                    Case "surfacearea"
                        Return New SurfaceArea(parameterInfo, configuration, False)
                    Case "surfaceareaindocumentunit"
                        Return New SurfaceArea(parameterInfo, configuration, True)
                    Case "volume"
                        Return New Volume(parameterInfo, configuration, False)
                    Case "volumeindocumentunit"
                        Return New Volume(parameterInfo, configuration, True)
                End Select

        End Select
        ' Names that are listed but have no case here, such as Density and FixedMass, and any
        ' non-MassProperty parameter type, return Nothing.
        Return Nothing
    End Function

    Public Overrides ReadOnly Property Type() As FeatureType
        Get
            Return FeatureType.MassProperties
        End Get
    End Property

End Class

''' <summary>
''' Volume of one configuration, recomputed from the native document on every read.
''' </summary>
Public Class Volume
    Inherits SolbeLia.Cad.Parameter

    Friend Sub New(info As IParameterInfo, configuration As IConfiguration, useDocumentUnit As Boolean)
        MyBase.New(info, configuration)
        _useDocumentUnit = useDocumentUnit
    End Sub

    Public ReadOnly Property UseDocumentUnit() As Boolean
        Get
            Return _useDocumentUnit
        End Get
    End Property
    Private _useDocumentUnit As Boolean

    ''' <summary>
    ''' Reads the active mass-property array of the named configuration and returns an empty value
    ''' whenever the configuration or the array cannot be obtained.
    ''' </summary>
    Protected Overrides Function ReadValue() As ParameterValue
        Dim result As ParameterValue = ParameterValue.Empty

        Dim configurationName As String = String.Empty
        ' With no configuration, the lookup runs with an empty name; if that finds nothing, the
        ' early return below yields an empty value.
        If Not (Configuration Is Nothing) Then configurationName = Configuration.Name

        Dim fileDocument As Document = CType(Info.Feature.Document, Document)
        Dim context As DocumentContext = CType(fileDocument.Context, DocumentContext)
        Dim nativeDocument As ISwDMDocument19 = fileDocument.NativeDocument
        Dim nativeConfigurationManager As SwDMConfigurationMgr = nativeDocument.ConfigurationManager
        Dim nativeConfiguration As ISwDMConfiguration17 = CType(nativeConfigurationManager.GetConfigurationByName(configurationName), ISwDMConfiguration17)
        If nativeConfiguration Is Nothing Then
            Return result
        End If
        Dim massPropError As SwDmMassPropError

        ' massPropError is filled by the call but not checked; only a Nothing array stops the
        ' read.
        Dim rawMassProperties As Array = nativeConfiguration.GetMassProperties(massPropError)
        If rawMassProperties Is Nothing Then
            Return result
        End If

        ' Positions 3, 4 and 5 are read as volume, surface area and mass; ElementAtOrDefault gives
        ' 0.0 when the array is shorter, while Cast throws if an element is not a boxed Double.
        Dim rawValues As IEnumerable(Of Double) = rawMassProperties.Cast(Of Double)
        Dim volumeValue As Double = rawValues.ElementAtOrDefault(3)
        Dim surfaceAreaValue As Double = rawValues.ElementAtOrDefault(4)
        Dim massValue As Double = rawValues.ElementAtOrDefault(5)

        Dim properties As SolbeLia.Cad.MassProperties
        ' The flag picks only which units go into MassProperties: the document's own units, or
        ' kilogram, meter and cubic meter.
        If _useDocumentUnit Then
            Dim documentLengthUnit As LengthUnit = fileDocument.GetUnitMassPropMassLength()
            Dim documentMassUnit As MassUnit = fileDocument.GetUnitMassPropMass()
            Dim documentVolumeUnit As VolumeUnit = fileDocument.GetUnitMassPropMassVolume()
            properties = New SolbeLia.Cad.MassProperties(massValue,
                                                                 volumeValue,
                                                                 surfaceAreaValue,
                                                                 documentMassUnit,
                                                                 documentLengthUnit,
                                                                 documentVolumeUnit)
        Else
            properties = New SolbeLia.Cad.MassProperties(massValue,
                                                                 volumeValue,
                                                                 surfaceAreaValue,
                                                                 MassUnit.Kilogram,
                                                                 LengthUnit.Meter,
                                                                 VolumeUnit.Meters3)
        End If

        ' The expression is formatted with the current culture, so 0.5 becomes "0,5" under a
        ' comma-decimal culture, while EvaluatedValue keeps the Double.
        result.Expression = properties.VolumeInDocumentUnit.ToString(Globalization.CultureInfo.CurrentCulture)
        result.EvaluatedValue = properties.VolumeInDocumentUnit

        Return result
    End Function

    Protected Overrides Sub WriteValue(value As ParameterValue)

    End Sub

End Class

''' <summary>
''' Same read path as Volume, except the surface-area property of MassProperties is returned.
''' </summary>
Public Class SurfaceArea
    Inherits SolbeLia.Cad.Parameter

    Friend Sub New(info As IParameterInfo, configuration As IConfiguration, useDocumentUnit As Boolean)
        MyBase.New(info, configuration)
        _useDocumentUnit = useDocumentUnit
    End Sub

    Public ReadOnly Property UseDocumentUnit() As Boolean
        Get
            Return _useDocumentUnit
        End Get
    End Property
    Private _useDocumentUnit As Boolean

    Protected Overrides Function ReadValue() As ParameterValue
        Dim result As ParameterValue = ParameterValue.Empty

        Dim configurationName As String = String.Empty
        If Not (Configuration Is Nothing) Then configurationName = Configuration.Name

        Dim fileDocument As Document = CType(Info.Feature.Document, Document)
        Dim context As DocumentContext = CType(fileDocument.Context, DocumentContext)
        Dim nativeDocument As ISwDMDocument19 = fileDocument.NativeDocument
        Dim nativeConfigurationManager As SwDMConfigurationMgr = nativeDocument.ConfigurationManager
        Dim nativeConfiguration As ISwDMConfiguration17 = CType(nativeConfigurationManager.GetConfigurationByName(configurationName), ISwDMConfiguration17)
        If nativeConfiguration Is Nothing Then
            Return result
        End If
        Dim massPropError As SwDmMassPropError

        Dim rawMassProperties As Array = nativeConfiguration.GetMassProperties(massPropError)
        If rawMassProperties Is Nothing Then
            Return result
        End If

        Dim rawValues As IEnumerable(Of Double) = rawMassProperties.Cast(Of Double)
        Dim volumeValue As Double = rawValues.ElementAtOrDefault(3)
        Dim surfaceAreaValue As Double = rawValues.ElementAtOrDefault(4)
        Dim massValue As Double = rawValues.ElementAtOrDefault(5)

        Dim properties As SolbeLia.Cad.MassProperties
        If _useDocumentUnit Then
            Dim documentLengthUnit As LengthUnit = fileDocument.GetUnitMassPropMassLength()
            Dim documentMassUnit As MassUnit = fileDocument.GetUnitMassPropMass()
            Dim documentVolumeUnit As VolumeUnit = fileDocument.GetUnitMassPropMassVolume()
            properties = New SolbeLia.Cad.MassProperties(massValue,
                                                                 volumeValue,
                                                                 surfaceAreaValue,
                                                                 documentMassUnit,
                                                                 documentLengthUnit,
                                                                 documentVolumeUnit)
        Else
            properties = New SolbeLia.Cad.MassProperties(massValue,
                                                                 volumeValue,
                                                                 surfaceAreaValue,
                                                                 MassUnit.Kilogram,
                                                                 LengthUnit.Meter,
                                                                 VolumeUnit.Meters3)
        End If
        result.Expression = properties.SurfaceAreaInDocumentUnit.ToString(Globalization.CultureInfo.CurrentCulture)
        result.EvaluatedValue = properties.SurfaceAreaInDocumentUnit

        Return result
    End Function

    Protected Overrides Sub WriteValue(value As ParameterValue)

    End Sub

End Class

''' <summary>
''' Unlike Volume and SurfaceArea, Mass requires a configuration name and reports a failed lookup
''' with an exception instead of an empty value.
''' </summary>
Public Class Mass
    Inherits SolbeLia.Cad.Parameter

    Friend Sub New(info As IParameterInfo, configuration As IConfiguration, useDocumentUnit As Boolean)
        MyBase.New(info, configuration)
        _useDocumentUnit = useDocumentUnit
    End Sub

    Public ReadOnly Property UseDocumentUnit() As Boolean
        Get
            Return _useDocumentUnit
        End Get
    End Property
    Private _useDocumentUnit As Boolean

    Protected Overrides Function ReadValue() As ParameterValue
        Dim result As ParameterValue = ParameterValue.Empty

        Dim configurationName As String = String.Empty
        If Not (Configuration Is Nothing) Then configurationName = Configuration.Name

        ' A missing configuration or an empty name returns an empty value before the native
        ' document is touched.
        If String.IsNullOrEmpty(configurationName) Then
            Return result
        End If

        Dim fileDocument As Document = CType(Info.Feature.Document, Document)
        Dim context As DocumentContext = CType(fileDocument.Context, DocumentContext)
        Dim nativeDocument As ISwDMDocument19 = fileDocument.NativeDocument
        Dim nativeConfigurationManager As SwDMConfigurationMgr2 = CType(nativeDocument.ConfigurationManager, SwDMConfigurationMgr2)
        Dim configError As SwDMConfigurationError
        ' GetConfigurationByName2 reports why the lookup failed through configError, which is
        ' placed in the exception message below.
        Dim nativeConfiguration As ISwDMConfiguration17 = CType(nativeConfigurationManager.GetConfigurationByName2(configurationName, configError), ISwDMConfiguration17)
        If nativeConfiguration Is Nothing Then
            Throw New InvalidOperationException(String.Format("Failed to get configuration {0} for {1}: {2}", configurationName, fileDocument.FileName, configError))
        End If

        Dim massPropError As SwDmMassPropError
        Dim rawMassProperties As Array = nativeConfiguration.GetMassProperties(massPropError)
        ' A failed mass-property read still returns an empty value rather than throwing.
        If rawMassProperties Is Nothing Then
            Return result
        End If

        Dim rawValues As IEnumerable(Of Double) = rawMassProperties.Cast(Of Double)
        Dim volumeValue As Double = rawValues.ElementAtOrDefault(3)
        Dim surfaceAreaValue As Double = rawValues.ElementAtOrDefault(4)
        Dim massValue As Double = rawValues.ElementAtOrDefault(5)

        Dim properties As SolbeLia.Cad.MassProperties
        If _useDocumentUnit Then
            Dim documentLengthUnit As LengthUnit = fileDocument.GetUnitMassPropMassLength()
            Dim documentMassUnit As MassUnit = fileDocument.GetUnitMassPropMass()
            Dim documentVolumeUnit As VolumeUnit = fileDocument.GetUnitMassPropMassVolume()
            properties = New SolbeLia.Cad.MassProperties(massValue,
                                                                 volumeValue,
                                                                 surfaceAreaValue,
                                                                 documentMassUnit,
                                                                 documentLengthUnit,
                                                                 documentVolumeUnit)
        Else
            properties = New SolbeLia.Cad.MassProperties(massValue,
                                                                 volumeValue,
                                                                 surfaceAreaValue,
                                                                 MassUnit.Kilogram,
                                                                 LengthUnit.Meter,
                                                                 VolumeUnit.Meters3)
        End If

        result.Expression = properties.MassInDocumentUnit.ToString(Globalization.CultureInfo.CurrentCulture)
        result.EvaluatedValue = properties.MassInDocumentUnit

        Return result
    End Function

    Protected Overrides Sub WriteValue(value As ParameterValue)

    End Sub
End Class

''' <summary>
''' Settings pseudo-feature; every instance shares one static factory, so the parameter list and
''' parameter kinds are the same for all documents.
''' </summary>
Public Class DocumentSettings
    Inherits Feature

    Private Shared _settingFactory As SolbeLia.SolidWorks.Common.SettingFactory

    Friend Sub New(parent As Document)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' Runs once per type before first use and registers how each setting kind becomes a parameter
    ''' object.
    ''' </summary>
    Shared Sub New()
        _settingFactory = New SolbeLia.SolidWorks.Common.SettingFactory()

        _settingFactory.InitializeEnumSettings(
                                Function(i, c, e, t)
                                    ' An enum setting with no enum type is exposed as a raw
                                    ' integer; otherwise its values are mapped to names by
                                    ' EnumSettingParameter.
                                    If t Is Nothing Then
                                        Return New IntegerSettingParameter(i, c, e)
                                    End If
                                    Return New EnumSettingParameter(i, c, e, t)
                                End Function)

        _settingFactory.InitializeToggleSettings(
                                Function(i, c, e)
                                    Return New BooleanSettingParameter(i, c, e)
                                End Function)
    End Sub

    Public Overrides Function GetParameters() As System.Collections.Generic.IDictionary(Of String, IParameterInfo)
        ' Both listing and creation go through the shared factory, so a parameter can be created
        ' only from info that the factory knows.
        Return _settingFactory.GetParameters(Me)
    End Function

    Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter
        Return _settingFactory.CreateSetting(parameterInfo, configuration)
    End Function

    Public Overrides ReadOnly Property Type() As FeatureType
        Get
            Return FeatureType.Settings
        End Get
    End Property

End Class
