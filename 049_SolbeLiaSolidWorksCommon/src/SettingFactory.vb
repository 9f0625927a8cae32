' Registers SolidWorks user-preference settings as named parameters and turns raw preference
' values into readable text. The Initialize methods walk the integer, toggle, double and string
' preference enums. For each member they store a ParameterInfo builder in _settingParameters and a
' parameter factory in _parameterFactories, under the member name without its first two
' characters. GetParameters replays the builders against a feature to list the settings, and
' CreateSetting later finds the factory by the info's name and runs the caller-supplied
' createParameter delegate for a configuration. The shared _enumTypes table, built once by
' GetEnumTypes, links integer preferences to the enum that names their values; it feeds both the
' integer factories and the two Convert functions. Until an Initialize method has run on an
' instance, GetParameters returns an empty dictionary and CreateSetting returns Nothing.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.Diagnostics
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' Each instance keeps its own two registries and fills them only through its Initialize methods,
''' while _enumTypes is shared by all instances.
''' </summary>
Public Class SettingFactory

    ''' <summary>
    ''' Maps a setting name to a function that builds the parameter for a given info and
    ''' configuration. The name is the enum member name minus its first two characters. Keys use the
    ''' default case-sensitive string comparer, and names from the integer, toggle, double and
    ''' string enums all share this one dictionary.
    ''' </summary>
    Private _parameterFactories As New Dictionary(Of String, Func(Of IParameterInfo, IConfiguration, IParameter))
    ''' <summary>
    ''' Shared and filled once at type initialization by GetEnumTypes, so the Convert functions can
    ''' use it without an instance. Only integer preferences listed there get a value enum; the rest
    ''' are handled as plain numbers.
    ''' </summary>
    Private Shared _enumTypes As IDictionary(Of swUserPreferenceIntegerValue_e, Type) = GetEnumTypes()
    ''' <summary>
    ''' Holds one ParameterInfo builder per registration, in registration order, which GetParameters
    ''' replays against a feature. Unlike _parameterFactories, this list is not checked for
    ''' duplicates, so a repeated name appears here once per occurrence.
    ''' </summary>
    Private _settingParameters As New List(Of Func(Of IFeature, ParameterInfo))

    ''' <summary>
    ''' Translates a value from the document-manager units enum by rebuilding the matching
    ''' interactive preference name: the member name minus its first four characters, prefixed with
    ''' sw, so a member named swDmAbc maps to swAbc. An undefined enumValue turns into digits from
    ''' ToString, so Substring can throw for short numbers and Enum.Parse throws when no member
    ''' matches; neither is caught here.
    ''' </summary>
    Public Shared Function ConvertOfflineSettingValueToString(enumValue As Integer, value As Integer) As String

        'get online enum value equivalent from offline enum
        Dim enumName As String = "sw" & CType(enumValue, swDmDocumentUnitsIntegerValue_e).ToString().Substring(4)
        ' Enum.Parse with no ignoreCase argument is case-sensitive, so the rebuilt name must match
        ' the online member name exactly.
        Dim offlineConverted As Integer = CInt(System.Enum.Parse(GetType(swUserPreferenceIntegerValue_e), enumName))
        ' The parsed number is the online preference value, so the same _enumTypes table serves
        ' both offline and online values.
        Return ConvertOnlineSettingValueToString(offlineConverted, value)

    End Function

    ''' <summary>
    ''' Turns a raw integer preference value into a short display name when the preference has a
    ''' value enum in _enumTypes, and otherwise into its decimal text. Example: if the mapped enum
    ''' names the value swAbc_Def, removing sw gives Abc_Def, and the text after the last
    ''' underscore, Def, is returned.
    ''' </summary>
    Public Shared Function ConvertOnlineSettingValueToString(enumValue As Integer, value As Integer) As String
        'translate proper enum values to string
        Dim setting = CType(enumValue, swUserPreferenceIntegerValue_e)
        If _enumTypes.ContainsKey(setting) Then
            ' GetName returns Nothing when value is not defined in the mapped enum. Such a value
            ' goes to the numeric fallback.
            Dim valueString As String = System.Enum.GetName(_enumTypes(setting), value)
            If valueString Is Nothing Then Return value.ToString()
            ' Only a leading sw is removed; a name without it keeps all its characters for the
            ' underscore step.
            If valueString.StartsWith("sw") Then valueString = valueString.Substring(2)
            Dim lastIndex As Integer = valueString.LastIndexOf("_"c)
            ' The test is greater than zero, so an underscore in the first position keeps the
            ' whole name, and a name with no underscore (index -1) is returned unchanged. A name
            ' ending in an underscore yields an empty string.
            If lastIndex > 0 Then valueString = valueString.Substring(lastIndex + 1)
            Return valueString
        End If

        ' Preferences with no entry in _enumTypes fall back to the value's decimal text, the same
        ' result as an undefined value of a mapped enum.
        Return value.ToString()
    End Function


    ''' <summary>
    ''' Registers every member of the integer preference enum. When CreateSetting is called later,
    ''' createParameter receives the info, the configuration, the preference's numeric value, and
    ''' either the value enum from _enumTypes or Nothing; it is not run during registration.
    ''' </summary>
    Public Sub InitializeEnumSettings(createParameter As Func(Of IParameterInfo, IConfiguration, Integer, Type, IParameter))
        ' Enum.GetValues returns one entry per member, so members that share a value repeat that
        ' value, and ToString then gives the same name for each repeat; the duplicate check below
        ' handles those.
        For Each item In [Enum].GetValues(GetType(swUserPreferenceIntegerValue_e)).Cast(Of swUserPreferenceIntegerValue_e)()

            Dim name As String = item.ToString()
            ' Drops the first two characters, which GetSettingEnumValueBySettingName adds back as
            ' sw, so the dictionary key is the bare preference name.
            name = name.Substring(2)
            ' The builder is added before the duplicate check, so a repeated name still yields
            ' another ParameterInfo; GetParameters logs it if adding the repeat fails.
            _settingParameters.Add(Function(f) New ParameterInfo(f, ParameterType.Setting, name))
            ' Only the first occurrence of a name gets a factory, and later ones are only logged.
            ' The check also skips names already registered by another Initialize method, so
            ' Dictionary.Add cannot throw in this loop.
            If _parameterFactories.ContainsKey(name) Then
                Trace.TraceError("**error**: Duplicate setting name: " & name)
            Else
                If _enumTypes.ContainsKey(item) Then
                    Dim enumType As Type = _enumTypes(item)
                    ' item, name and enumType belong to this iteration, so each lambda keeps its
                    ' own preference number and value enum when CreateSetting invokes it later.
                    _parameterFactories.Add(name, Function(i, c) createParameter.Invoke(i, c, CInt(item), enumType))
                Else
                    _parameterFactories.Add(name, Function(i, c) createParameter.Invoke(i, c, CInt(item), Nothing))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Toggle, double and string preferences have no value enum, so they share the generic
    ''' registration and differ only in which preference enum is walked; their factories receive
    ''' just the preference's numeric value.
    ''' </summary>
    Public Sub InitializeToggleSettings(createParameter As Func(Of IParameterInfo, IConfiguration, Integer, IParameter))
        InitializeSettings(Of swUserPreferenceToggle_e)(createParameter)
    End Sub

    Public Sub InitializeDoubleSettings(createParameter As Func(Of IParameterInfo, IConfiguration, Integer, IParameter))
        InitializeSettings(Of swUserPreferenceDoubleValue_e)(createParameter)
    End Sub

    Public Sub InitializeStringSettings(createParameter As Func(Of IParameterInfo, IConfiguration, Integer, IParameter))
        InitializeSettings(Of swUserPreferenceStringValue_e)(createParameter)
    End Sub

    ''' <summary>
    ''' Registers one builder and one factory per member name of T. Unlike InitializeEnumSettings,
    ''' it does not check for existing keys. Calling it twice for the same T, or meeting a name
    ''' another category already registered, makes Dictionary.Add throw ArgumentException, after the
    ''' earlier names and that name's builder were already added.
    ''' </summary>
    Private Sub InitializeSettings(Of T)(createParameter As Func(Of IParameterInfo, IConfiguration, Integer, IParameter))
        Dim enumType = GetType(T)
        Dim names As String() = [Enum].GetNames(enumType)
        ' Cast(Of Integer) unboxes each enum value, which works only while the enum's underlying
        ' type is Integer.
        Dim values = [Enum].GetValues(enumType).Cast(Of Integer)

        ' GetNames and GetValues return members in the same order, sorted by value, so zipping
        ' pairs each name with its own value; members sharing a value keep their distinct names
        ' here.
        For Each nameValue In names.Zip(values, Function(name, value) New KeyValuePair(Of String, Integer)(name, value))
            Dim n As String = nameValue.Key
            Dim value As Integer = nameValue.Value
            ' Same two-character prefix removal as in InitializeEnumSettings, written with an
            ' explicit length.
            Dim name = n.Substring(2, n.Length - 2)
            _settingParameters.Add(Function(f) New ParameterInfo(f, ParameterType.Setting, name))
            ' value and name are declared inside the loop, so each factory captures its own pair
            ' rather than the last iteration's.
            _parameterFactories.Add(name, Function(i, c) createParameter.Invoke(i, c, value))
        Next
    End Sub

    ''' <summary>
    ''' Builds the table of integer preferences whose values are named by another enum; several keys
    ''' share the same value enum. Each key may appear only once, because Dictionary.Add throws on a
    ''' repeat, and since this runs from the shared field initializer, that would surface as a
    ''' TypeInitializationException on first use of SettingFactory. A number not defined in the
    ''' installed enum is still accepted as a key, but InitializeEnumSettings, which walks defined
    ''' members only, never looks it up.
    ''' </summary>
    Private Shared Function GetEnumTypes() As IDictionary(Of swUserPreferenceIntegerValue_e, Type)
        Dim enumTypes As New Dictionary(Of swUserPreferenceIntegerValue_e, Type)
        enumTypes.Add(CType(450, swUserPreferenceIntegerValue_e), GetType(swDetailingLeadingZero_e))
        enumTypes.Add(CType(48, swUserPreferenceIntegerValue_e), GetType(swFractionDisplay_e))
        enumTypes.Add(CType(524, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(477, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(250, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsLabel_e))
        enumTypes.Add(CType(418, swUserPreferenceIntegerValue_e), GetType(swDimXpertTolType_e))
        enumTypes.Add(CType(265, swUserPreferenceIntegerValue_e), GetType(swDetailingLeadingZero_e))
        enumTypes.Add(CType(471, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(479, swUserPreferenceIntegerValue_e), GetType(swDetailingHalfSectionArrow_e))
        enumTypes.Add(CType(353, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(432, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(348, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(314, swUserPreferenceIntegerValue_e), GetType(swDetailingDimXpertChamferInstanceStyle_e))
        enumTypes.Add(CType(446, swUserPreferenceIntegerValue_e), GetType(swDetailingDualDimPosition_e))
        enumTypes.Add(CType(367, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(390, swUserPreferenceIntegerValue_e), GetType(swCenterLineMarkOrient_e))
        enumTypes.Add(CType(54, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(496, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(98, swUserPreferenceIntegerValue_e), GetType(swBalloonFit_e))
        enumTypes.Add(CType(433, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(603, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(312, swUserPreferenceIntegerValue_e), GetType(swDetailingDimXpertSlotStyle_e))
        enumTypes.Add(CType(311, swUserPreferenceIntegerValue_e), GetType(swDetailingDimXpertChamferStyle_e))
        enumTypes.Add(CType(27, swUserPreferenceIntegerValue_e), GetType(swDimensionPrecisionSettings_e))
        enumTypes.Add(CType(29, swUserPreferenceIntegerValue_e), GetType(swDimensionPrecisionSettings_e))
        enumTypes.Add(CType(337, swUserPreferenceIntegerValue_e), GetType(swUnitsTimeUnit_e))
        enumTypes.Add(CType(199, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(243, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsScale_e))
        enumTypes.Add(CType(66, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(410, swUserPreferenceIntegerValue_e), GetType(swDimXpertTolType_e))
        enumTypes.Add(CType(356, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(383, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(559, swUserPreferenceIntegerValue_e), GetType(swLineEndCaps_e))
        enumTypes.Add(CType(414, swUserPreferenceIntegerValue_e), GetType(swDimXpertTolType_e))
        enumTypes.Add(CType(93, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(544, swUserPreferenceIntegerValue_e), GetType(swDetailingLinearForeshortened_e))
        enumTypes.Add(CType(249, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsName_e))
        enumTypes.Add(CType(501, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(259, swUserPreferenceIntegerValue_e), GetType(swUnitsMassPropMass_e))
        enumTypes.Add(CType(38, swUserPreferenceIntegerValue_e), GetType(swArrowStyle_e))
        enumTypes.Add(CType(497, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(73, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(368, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(489, swUserPreferenceIntegerValue_e), GetType(swLeaderSide_e))
        enumTypes.Add(CType(542, swUserPreferenceIntegerValue_e), GetType(swDetailingSectionViewLineStyle_e))
        enumTypes.Add(CType(203, swUserPreferenceIntegerValue_e), GetType(swTextJustification_e))
        enumTypes.Add(CType(366, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(409, swUserPreferenceIntegerValue_e), GetType(swDimXpertTolType_e))
        enumTypes.Add(CType(45, swUserPreferenceIntegerValue_e), GetType(swImageQualityWireframe_e))
        enumTypes.Add(CType(364, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(35, swUserPreferenceIntegerValue_e), GetType(swBalloonFit_e))
        enumTypes.Add(CType(458, swUserPreferenceIntegerValue_e), GetType(swPunchTableTagStyle_e))
        enumTypes.Add(CType(74, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(44, swUserPreferenceIntegerValue_e), GetType(swImageQualityShaded_e))
        enumTypes.Add(CType(64, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(413, swUserPreferenceIntegerValue_e), GetType(swDimXpertTolType_e))
        enumTypes.Add(CType(345, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(607, swUserPreferenceIntegerValue_e), GetType(swBalloonStyle_e))
        enumTypes.Add(CType(515, swUserPreferenceIntegerValue_e), GetType(swDetailingViewRotation_e))
        enumTypes.Add(CType(241, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsName_e))
        enumTypes.Add(CType(344, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(30, swUserPreferenceIntegerValue_e), GetType(swTextJustification_e))
        enumTypes.Add(CType(333, swUserPreferenceIntegerValue_e), GetType(swUnitsEnergyUnit_e))
        enumTypes.Add(CType(200, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(149, swUserPreferenceIntegerValue_e), GetType(swDatumDisplayType_e))
        enumTypes.Add(CType(31, swUserPreferenceIntegerValue_e), GetType(swLeaderSide_e))
        enumTypes.Add(CType(347, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(222, swUserPreferenceIntegerValue_e), GetType(swRevisionTableTagStyle_e))
        enumTypes.Add(CType(65, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(417, swUserPreferenceIntegerValue_e), GetType(swDimXpertTolType_e))
        enumTypes.Add(CType(550, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(459, swUserPreferenceIntegerValue_e), GetType(swArrowStyle_e))
        enumTypes.Add(CType(72, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(370, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(188, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(435, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(518, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsName_e))
        enumTypes.Add(CType(254, swUserPreferenceIntegerValue_e), GetType(swLengthUnit_e))
        enumTypes.Add(CType(493, swUserPreferenceIntegerValue_e), GetType(swArrowPlacement_e))
        enumTypes.Add(CType(351, swUserPreferenceIntegerValue_e), GetType(swLeaderSide_e))
        enumTypes.Add(CType(419, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(264, swUserPreferenceIntegerValue_e), GetType(swBendNoteStyle_e))
        enumTypes.Add(CType(223, swUserPreferenceIntegerValue_e), GetType(swRevisionTableSymbolShape_e))
        enumTypes.Add(CType(263, swUserPreferenceIntegerValue_e), GetType(swUnitSystem_e))
        enumTypes.Add(CType(255, swUserPreferenceIntegerValue_e), GetType(swFractionDisplay_e))
        enumTypes.Add(CType(525, swUserPreferenceIntegerValue_e), GetType(swBalloonStyle_e))
        enumTypes.Add(CType(549, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(408, swUserPreferenceIntegerValue_e), GetType(swDimXpertGeneralTolClass_e))
        enumTypes.Add(CType(511, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsName_e))
        enumTypes.Add(CType(258, swUserPreferenceIntegerValue_e), GetType(swLengthUnit_e))
        enumTypes.Add(CType(400, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(472, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(296, swUserPreferenceIntegerValue_e), GetType(swDetailingForeshortenedDiameterStyle_e))
        enumTypes.Add(CType(17, swUserPreferenceIntegerValue_e), GetType(swDimensionArrowsSide_e))
        enumTypes.Add(CType(499, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(70, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(601, swUserPreferenceIntegerValue_e), GetType(swSheetMetalMBDBendNotesStyle_e))
        enumTypes.Add(CType(478, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(360, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(239, swUserPreferenceIntegerValue_e), GetType(swHoleTableTagStyle_e))
        enumTypes.Add(CType(335, swUserPreferenceIntegerValue_e), GetType(swUnitsPowerUnit_e))
        enumTypes.Add(CType(310, swUserPreferenceIntegerValue_e), GetType(swLineEndCaps_e))
        enumTypes.Add(CType(14, swUserPreferenceIntegerValue_e), GetType(swDetailingDualDimPosition_e))
        enumTypes.Add(CType(457, swUserPreferenceIntegerValue_e), GetType(swDetailingDualDimPosition_e))
        enumTypes.Add(CType(68, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(156, swUserPreferenceIntegerValue_e), GetType(swDetailingChamferDimXStyle_e))
        enumTypes.Add(CType(517, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(362, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(350, swUserPreferenceIntegerValue_e), GetType(swLeaderStyle_e))
        enumTypes.Add(CType(444, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsDelimiter_e))
        enumTypes.Add(CType(57, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(300, swUserPreferenceIntegerValue_e), GetType(swDetailingDimFractionScaleIndex_e))
        enumTypes.Add(CType(61, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(40, swUserPreferenceIntegerValue_e), GetType(swArrowStyle_e))
        enumTypes.Add(CType(449, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(252, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsDelimiter_e))
        enumTypes.Add(CType(238, swUserPreferenceIntegerValue_e), GetType(swDetailingStandard_e))
        enumTypes.Add(CType(512, swUserPreferenceIntegerValue_e), GetType(swViewIndication_e))
        enumTypes.Add(CType(246, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsLabel_e))
        enumTypes.Add(CType(247, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsScale_e))
        enumTypes.Add(CType(454, swUserPreferenceIntegerValue_e), GetType(swBendTableTagStyle_e))
        enumTypes.Add(CType(365, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(41, swUserPreferenceIntegerValue_e), GetType(swDetailingVirtualSharp_e))
        enumTypes.Add(CType(91, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(372, swUserPreferenceIntegerValue_e), GetType(swDetailingChamferDimLeaderStyle_e))
        enumTypes.Add(CType(34, swUserPreferenceIntegerValue_e), GetType(swBalloonStyle_e))
        enumTypes.Add(CType(605, swUserPreferenceIntegerValue_e), GetType(swLeaderSide_e))
        enumTypes.Add(CType(343, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(228, swUserPreferenceIntegerValue_e), GetType(swBalloonLayoutType_e))
        enumTypes.Add(CType(187, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(33, swUserPreferenceIntegerValue_e), GetType(swBalloonFit_e))
        enumTypes.Add(CType(313, swUserPreferenceIntegerValue_e), GetType(swDetailingDimXpertFilletInstanceStyle_e))
        enumTypes.Add(CType(309, swUserPreferenceIntegerValue_e), GetType(swLineEndCaps_e))
        enumTypes.Add(CType(443, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsScale_e))
        enumTypes.Add(CType(71, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(358, swUserPreferenceIntegerValue_e), GetType(swLeaderStyle_e))
        enumTypes.Add(CType(606, swUserPreferenceIntegerValue_e), GetType(swLeaderStyle_e))
        enumTypes.Add(CType(369, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(510, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsDelimiter_e))
        enumTypes.Add(CType(97, swUserPreferenceIntegerValue_e), GetType(swBalloonStyle_e))
        enumTypes.Add(CType(25, swUserPreferenceIntegerValue_e), GetType(swDimensionPrecisionSettings_e))
        enumTypes.Add(CType(60, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(381, swUserPreferenceIntegerValue_e), GetType(swDatumGbLeaderStyle_e))
        enumTypes.Add(CType(90, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(39, swUserPreferenceIntegerValue_e), GetType(swArrowStyle_e))
        enumTypes.Add(CType(527, swUserPreferenceIntegerValue_e), GetType(swLocationLabelText_e))
        enumTypes.Add(CType(361, swUserPreferenceIntegerValue_e), GetType(swLeaderSide_e))
        enumTypes.Add(CType(509, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsScale_e))
        enumTypes.Add(CType(434, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(69, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(59, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(224, swUserPreferenceIntegerValue_e), GetType(swZeroQuantityDisplay_e))
        enumTypes.Add(CType(500, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(551, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(299, swUserPreferenceIntegerValue_e), GetType(swDetailingDimFractionStyle_e))
        enumTypes.Add(CType(260, swUserPreferenceIntegerValue_e), GetType(swUnitsMassPropVolume_e))
        enumTypes.Add(CType(516, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(529, swUserPreferenceIntegerValue_e), GetType(swDrawingSheetsZonesOrigin_e))
        enumTypes.Add(CType(53, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(523, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(448, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(528, swUserPreferenceIntegerValue_e), GetType(swLocationLabelText_e))
        enumTypes.Add(CType(498, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(522, swUserPreferenceIntegerValue_e), GetType(swUnitsDecimalRounding_e))
        enumTypes.Add(CType(352, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(462, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(262, swUserPreferenceIntegerValue_e), GetType(swUnitsForce_e))
        enumTypes.Add(CType(55, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(363, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(415, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(36, swUserPreferenceIntegerValue_e), GetType(swBalloonTextContent_e))
        enumTypes.Add(CType(37, swUserPreferenceIntegerValue_e), GetType(swBalloonTextContent_e))
        enumTypes.Add(CType(297, swUserPreferenceIntegerValue_e), GetType(swRevisionTableMultipleSheetStyle_e))
        enumTypes.Add(CType(251, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsScale_e))
        enumTypes.Add(CType(455, swUserPreferenceIntegerValue_e), GetType(swDetailingStandard_e))
        enumTypes.Add(CType(513, swUserPreferenceIntegerValue_e), GetType(swDetailingViewRotation_e))
        enumTypes.Add(CType(470, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(488, swUserPreferenceIntegerValue_e), GetType(swTextJustification_e))
        enumTypes.Add(CType(416, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(490, swUserPreferenceIntegerValue_e), GetType(swLeaderStyle_e))
        enumTypes.Add(CType(13, swUserPreferenceIntegerValue_e), GetType(swDetailingStandard_e))
        enumTypes.Add(CType(202, swUserPreferenceIntegerValue_e), GetType(swTextAlignmentVertical_e))
        enumTypes.Add(CType(268, swUserPreferenceIntegerValue_e), GetType(swAreaHatchFillStyle_e))
        enumTypes.Add(CType(16, swUserPreferenceIntegerValue_e), GetType(swArrowStyle_e))
        enumTypes.Add(CType(245, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsName_e))
        enumTypes.Add(CType(67, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(526, swUserPreferenceIntegerValue_e), GetType(swBalloonFit_e))
        enumTypes.Add(CType(248, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsDelimiter_e))
        enumTypes.Add(CType(484, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(359, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(401, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(342, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(242, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsLabel_e))
        enumTypes.Add(CType(487, swUserPreferenceIntegerValue_e), GetType(swSheetMetalBendNotesBorderSize_e))
        enumTypes.Add(CType(486, swUserPreferenceIntegerValue_e), GetType(swBalloonStyle_e))
        enumTypes.Add(CType(354, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(346, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(468, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(58, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(63, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(485, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(420, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(438, swUserPreferenceIntegerValue_e), GetType(swDimXpertDisplayHoleDimensionType_e))
        enumTypes.Add(CType(308, swUserPreferenceIntegerValue_e), GetType(swLineEndCaps_e))
        enumTypes.Add(CType(56, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(62, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(602, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(412, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(220, swUserPreferenceIntegerValue_e), GetType(swLeaderStyle_e))
        enumTypes.Add(CType(608, swUserPreferenceIntegerValue_e), GetType(swBalloonFit_e))
        enumTypes.Add(CType(436, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(604, swUserPreferenceIntegerValue_e), GetType(swTextJustification_e))
        enumTypes.Add(CType(557, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(371, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(411, swUserPreferenceIntegerValue_e), GetType(swDimXpertBlockPrecision_e))
        enumTypes.Add(CType(349, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(47, swUserPreferenceIntegerValue_e), GetType(swLengthUnit_e))
        enumTypes.Add(CType(51, swUserPreferenceIntegerValue_e), GetType(swAngleUnit_e))
        enumTypes.Add(CType(461, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(548, swUserPreferenceIntegerValue_e), GetType(swLineStyles_e))
        enumTypes.Add(CType(355, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(382, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(32, swUserPreferenceIntegerValue_e), GetType(swBalloonStyle_e))
        enumTypes.Add(CType(357, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        enumTypes.Add(CType(244, swUserPreferenceIntegerValue_e), GetType(swDetailingViewLabelsDelimiter_e))
        enumTypes.Add(CType(92, swUserPreferenceIntegerValue_e), GetType(swLineWeights_e))
        Return enumTypes
    End Function

    ''' <summary>
    ''' Reverses the prefix removal done at registration by prepending sw and parsing against the
    ''' integer preference enum only. Names registered from the toggle, double or string enums
    ''' therefore return -1 unless the integer enum has a member with the same name. The generic
    ''' TryParse without ignoreCase is case-sensitive.
    ''' </summary>
    Public Shared Function GetSettingEnumValueBySettingName(settingName As String) As Integer
        Dim setting As swUserPreferenceIntegerValue_e
        If [Enum].TryParse("sw" + settingName, setting) Then Return CInt(setting)
        ' -1 marks a name with no matching integer preference member.
        Return -1
    End Function

    ''' <summary>
    ''' Creates a fresh dictionary for the feature on every call by invoking each stored builder, so
    ''' the result reflects whichever Initialize methods have run on this instance so far.
    ''' </summary>
    Public Function GetParameters(feature As IFeature) As IDictionary(Of String, IParameterInfo)
        Dim parameters As New ParameterInfoDictionary(feature)
        For Each p As Func(Of IFeature, ParameterInfo) In _settingParameters
            Dim f = p.Invoke(feature)
            ' Any exception from Add, not only a duplicate key, is logged with the info's name,
            ' and the loop moves on to the next builder.
            Try
                parameters.Add(f)
            Catch ex As Exception
                Trace.TraceError("Error: Duplicate paramter: " & f.Name)
            End Try
        Next
        ' Wrapped read-only so callers cannot add or remove entries through the returned view.
        Return New ReadOnlyDictionary(Of String, IParameterInfo)(parameters)
    End Function

    ''' <summary>
    ''' Builds the parameter for a Setting-type info by running the registered factory with this
    ''' configuration. Any other parameter type, or a name no Initialize method registered, gives
    ''' Nothing, so callers must handle a Nothing result.
    ''' </summary>
    Public Function CreateSetting(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter

        Select Case parameterInfo.ParameterType
            Case ParameterType.Setting
                ' The lookup uses the info's Name as stored, so it must match the prefix-stripped,
                ' case-sensitive key used at registration.
                If _parameterFactories.ContainsKey(parameterInfo.Name) Then
                    Return _parameterFactories(parameterInfo.Name).Invoke(parameterInfo, configuration)
                End If
                Return Nothing
            Case Else
                Return Nothing
        End Select
    End Function


End Class
