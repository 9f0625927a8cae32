' Exposes document-level user preferences of the native CAD document as parameters of a settings
' feature. DocumentSettings has no native feature of its own. It hands parameter listing and
' creation to one factory shared by all instances, which the shared constructor fills with
' builders for enum, integer, toggle, string and double settings. Each created parameter keeps an
' integer preference identifier. On ReadValue and WriteValue it resolves its owning Document
' through Info.Feature.Document and calls the matching GetUserPreference or SetUserPreference
' method of the native document. For enum, toggle, double and integer settings, Expression text
' that cannot be converted to the native type is ignored on write.
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.Common

Namespace SolbeLia.SolidWorks.CadSession

    ''' <summary>
    ''' Passes Nothing as the native feature to the base class; the settings exist only as
    ''' parameters built by the shared factory.
    ''' </summary>
    Public Class DocumentSettings
        Inherits Feature


        ''' <summary>
        ''' Shared by every DocumentSettings instance and filled once by the shared constructor,
        ''' which the language runs before any instance is created.
        ''' </summary>
        Private Shared _settingFactory As New SettingFactory()

        Friend Sub New(parent As Document)
            MyBase.New(parent, Nothing)
        End Sub
        Friend Sub New(parent As Feature)
            MyBase.New(parent, Nothing)
        End Sub

        ''' <summary>
        ''' Any exception is written to trace output and swallowed, so the type stays usable instead
        ''' of failing with a type-initialization error; any registration after the failing call is
        ''' then missing from the factory.
        ''' </summary>
        Shared Sub New()
            Try
                ' A setting registered without a .NET enum type (fourth argument Nothing) becomes
                ' a plain IntegerSettingParameter, and with a type it becomes an
                ' EnumSettingParameter that maps names to values; the DirectCast gives both
                ' branches of If the common IParameter type.
                _settingFactory.InitializeEnumSettings(Function(i, c, e, t) If(t Is Nothing, DirectCast(New IntegerSettingParameter(i, c, e), IParameter), New EnumSettingParameter(i, c, e, t)))
                _settingFactory.InitializeToggleSettings(Function(i, c, e) New BooleanSettingParameter(i, c, e))
                _settingFactory.InitializeStringSettings(Function(i, c, e) New StringSettingParameter(i, c, e))
                _settingFactory.InitializeDoubleSettings(Function(i, c, e) New DoubleSettingParameter(i, c, e))
            Catch ex As Exception
                System.Diagnostics.Trace.Write(ex.ToString())
            End Try
        End Sub

        ''' <summary>
        ''' Passes this instance to the factory, which builds the parameter info list; each
        ''' parameter later reaches its native document through Info.Feature.Document.
        ''' </summary>
        Public Overrides Function GetParameters() As IDictionary(Of String, IParameterInfo)
            Return _settingFactory.GetParameters(Me)
        End Function
        ''' <summary>
        ''' The configuration may be Nothing, which the string setting treats as the document-level
        ''' case that it reads and writes.
        ''' </summary>
        Public Overrides Function CreateParameter(parameterInfo As IParameterInfo, configuration As IConfiguration) As IParameter
            Return _settingFactory.CreateSetting(parameterInfo, configuration)
        End Function
        Public Overrides ReadOnly Property Type As FeatureType
            Get
                Return FeatureType.Settings
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Base for all native preference wrappers: it stores the integer identifier that subclasses
    ''' pass as the first argument of every native GetUserPreference and SetUserPreference call.
    ''' </summary>
    Public MustInherit Class SettingParameter
        Inherits Parameter

        Private _settingEnum As Integer
        Protected Sub New(info As IParameterInfo, configuration As IConfiguration, settingEnumValue As Integer)
            MyBase.New(info, configuration)
            _settingEnum = settingEnumValue
        End Sub

        Public ReadOnly Property SettingEnum As Integer
            Get
                Return _settingEnum
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Shows an integer preference as readable names taken from a .NET enum type, and writes a name
    ''' back as its integer.
    ''' </summary>
    Public Class EnumSettingParameter
        Inherits SettingParameter


        Private _enumDict As Dictionary(Of String, Integer)
        Private _reverseEnumDict As Dictionary(Of Integer, String)

        ''' <summary>
        ''' Throws ArgumentException when the given type is not an enum; the name and value tables
        ''' are built once here and never change afterwards.
        ''' </summary>
        Friend Sub New(info As IParameterInfo, configuration As IConfiguration, settingEnumValue As Integer, settingEnumType As Type)
            MyBase.New(info, configuration, settingEnumValue)
            Dim enumType As Type = settingEnumType
            If Not GetType(System.Enum).IsAssignableFrom(enumType) Then
                Throw New ArgumentException("T must be an enumeration type")
            End If

            Dim enumNames = System.Enum.GetNames(enumType)
            ' Drops everything up to and including the first underscore, then a leading "sw". For
            ' example, "swAbc_swLinear" becomes "swLinear" and then "Linear". A name with no
            ' underscore keeps its whole text because IndexOf returns -1 and the substring starts
            ' at 0.
            Dim cleanedNames = enumNames.Select(Function(s) As String
                                                    Dim s2 As String = s.Substring(s.IndexOf("_"c) + 1)

                                                    If s2.StartsWith("sw") Then
                                                        s2 = s2.Substring(2)
                                                    End If
                                                    Return s2
                                                End Function)
            ' Enum.GetNames and Enum.GetValues both list members in order of value, so zipping
            ' pairs each cleaned name with its own value; Cast(Of Integer) expects an enum whose
            ' underlying type is Integer.
            Dim enumValues = System.Enum.GetValues(enumType).Cast(Of Integer)()
            Dim enumPairs = cleanedNames.Zip(enumValues, Function(name, value) New KeyValuePair(Of String, Integer)(name, value))

            ' Name lookups ignore case under the current culture, so "linear" and "LINEAR" write
            ' the same value; ToDictionary throws if two cleaned names collide, and the reverse
            ' table throws if two names share one value.
            _enumDict = enumPairs.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value, StringComparer.CurrentCultureIgnoreCase)
            _reverseEnumDict = _enumDict.ToDictionary(Function(kvp) kvp.Value, Function(kvp) kvp.Key)
        End Sub

        ''' <summary>
        ''' Returns ParameterValue.Empty unless the native integer matches a known enum value; in
        ''' that case Expression and EvaluatedValue both hold the cleaned name.
        ''' </summary>
        Protected Overrides Function ReadValue() As ParameterValue
            Dim value = ParameterValue.Empty
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
            Dim context = CType(ownerDocument.Context, DocumentContext)
            Dim swValue = ownerDocument.NativeDocument.GetUserPreferenceIntegerValue(Me.SettingEnum)
            If (_reverseEnumDict.ContainsKey(swValue)) Then
                value.Expression = _reverseEnumDict(swValue)
                value.EvaluatedValue = value.Expression
            End If
            Return value
        End Function
        Protected Overrides Sub WriteValue(value As ParameterValue)
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
            Dim context = CType(ownerDocument.Context, DocumentContext)
            Dim doc = ownerDocument.NativeDocument
            ' An Expression that matches no cleaned name is ignored, and the native preference
            ' keeps its old value.
            If (_enumDict.ContainsKey(value.Expression)) Then
                Dim swValue = _enumDict(value.Expression)
                doc.SetUserPreferenceIntegerValue(Me.SettingEnum, swValue)
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Wraps an on/off preference whose value round-trips as the text True or False.
    ''' </summary>
    Public Class BooleanSettingParameter
        Inherits SettingParameter


        Private _enumDict As Dictionary(Of String, Integer)
        Private _reverseEnumDict As Dictionary(Of Integer, String)

        Friend Sub New(info As IParameterInfo, configuration As IConfiguration, settingEnumValue As Integer)
            MyBase.New(info, configuration, settingEnumValue)
        End Sub

        Protected Overrides Function ReadValue() As ParameterValue
            Dim value = ParameterValue.Empty
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
            Dim context = CType(ownerDocument.Context, DocumentContext)
            Dim boolValue = ownerDocument.NativeDocument.GetUserPreferenceToggle(Me.SettingEnum)
            value.EvaluatedValue = boolValue
            ' Invariant culture keeps the text as "True" or "False" whatever the UI language, and
            ' Boolean.TryParse in WriteValue accepts it in any letter case.
            value.Expression = boolValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Return value
        End Function
        Protected Overrides Sub WriteValue(value As ParameterValue)
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
            Dim context = CType(ownerDocument.Context, DocumentContext)
            Dim doc = ownerDocument.NativeDocument
            Dim boolValue As Boolean = False
            ' Text other than true or false leaves the native toggle unchanged.
            If (Boolean.TryParse(value.Expression, boolValue)) Then
                doc.SetUserPreferenceToggle(Me.SettingEnum, boolValue)
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Wraps a text preference, which is read and written only at document level.
    ''' </summary>
    Public Class StringSettingParameter
        Inherits SettingParameter


        Private _enumDict As Dictionary(Of String, Integer)
        Private _reverseEnumDict As Dictionary(Of Integer, String)

        Friend Sub New(info As IParameterInfo, configuration As IConfiguration, settingEnumValue As Integer)
            MyBase.New(info, configuration, settingEnumValue)
        End Sub

        Protected Overrides Function ReadValue() As ParameterValue
            Dim value = ParameterValue.Empty
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            ' When a configuration with a non-empty name is set, nothing is read and Empty is
            ' returned; WriteValue likewise writes nothing in that case.
            If String.IsNullOrEmpty(configName) Then
                Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
                Dim context = CType(ownerDocument.Context, DocumentContext)
                Dim stringValue = ownerDocument.NativeDocument.GetUserPreferenceStringValue(Me.SettingEnum)
                value.EvaluatedValue = stringValue
                value.Expression = stringValue
            End If
            Return value
        End Function
        Protected Overrides Sub WriteValue(value As ParameterValue)
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            If String.IsNullOrEmpty(configName) Then
                Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
                Dim context = CType(ownerDocument.Context, DocumentContext)
                ' The Expression is written as given, with no conversion or check.
                ownerDocument.NativeDocument.SetUserPreferenceStringValue(Me.SettingEnum, value.Expression)
            End If
        End Sub
    End Class
    Public Class DoubleSettingParameter
        Inherits SettingParameter


        Private _enumDict As Dictionary(Of String, Integer)
        Private _reverseEnumDict As Dictionary(Of Integer, String)

        Friend Sub New(info As IParameterInfo, configuration As IConfiguration, settingEnumValue As Integer)
            MyBase.New(info, configuration, settingEnumValue)
        End Sub

        Protected Overrides Function ReadValue() As ParameterValue
            Dim value = ParameterValue.Empty
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
            Dim context = CType(ownerDocument.Context, DocumentContext)
            Dim doubleValue = ownerDocument.NativeDocument.GetUserPreferenceDoubleValue(Me.SettingEnum)
            value.EvaluatedValue = doubleValue
            ' Formatted with the current culture, and Double.TryParse in WriteValue also uses the
            ' current culture, so the text round-trips; for example, 0.5 shows as "0,5" under a
            ' comma-decimal culture and parses back to 0.5.
            value.Expression = doubleValue.ToString(System.Globalization.CultureInfo.CurrentCulture)
            Return value
        End Function
        Protected Overrides Sub WriteValue(value As ParameterValue)
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
            Dim context = CType(ownerDocument.Context, DocumentContext)
            Dim doc = ownerDocument.NativeDocument
            Dim doubleValue As Double = 0
            ' Unparseable text leaves the native value unchanged.
            If (Double.TryParse(value.Expression, doubleValue)) Then
                doc.SetUserPreferenceDoubleValue(Me.SettingEnum, doubleValue)
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Used for enum settings registered without an enum type, so the raw integer is shown as text.
    ''' </summary>
    Public Class IntegerSettingParameter
        Inherits SettingParameter


        Private _enumDict As Dictionary(Of String, Integer)
        Private _reverseEnumDict As Dictionary(Of Integer, String)

        Friend Sub New(info As IParameterInfo, configuration As IConfiguration, settingEnumValue As Integer)
            MyBase.New(info, configuration, settingEnumValue)
        End Sub

        Protected Overrides Function ReadValue() As ParameterValue
            Dim value = ParameterValue.Empty
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
            Dim context = CType(ownerDocument.Context, DocumentContext)
            Dim intValue = ownerDocument.NativeDocument.GetUserPreferenceIntegerValue(Me.SettingEnum)
            value.EvaluatedValue = intValue
            value.Expression = intValue.ToString(System.Globalization.CultureInfo.CurrentCulture)
            Return value
        End Function
        Protected Overrides Sub WriteValue(value As ParameterValue)
            Dim configName = String.Empty
            If Me.Configuration IsNot Nothing Then configName = Me.Configuration.Name
            Dim ownerDocument = CType(Me.Info.Feature.Document, Document)
            Dim context = CType(ownerDocument.Context, DocumentContext)
            Dim doc = ownerDocument.NativeDocument
            Dim intValue As Integer = 0
            ' Integer.TryParse under the current culture rejects decimals and out-of-range text
            ' such as "3000000000", and the native value then stays unchanged.
            If (Integer.TryParse(value.Expression, intValue)) Then
                doc.SetUserPreferenceIntegerValue(Me.SettingEnum, intValue)
            End If
        End Sub
    End Class
End Namespace
