' Parameter classes that read document-level settings from a Document Manager document.
' SettingParameter holds the integer setting identifier. EnumSettingParameter builds two-way maps
' between shortened enum member names and their integer values when it is constructed. On each
' read it converts the identifier with SettingNames.ToSwDmSettingInteger, asks the native document
' for the integer, and returns the matching name.
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' Base for setting parameters; the identifier is fixed at construction.
''' </summary>
Public MustInherit Class SettingParameter
    Inherits Cad.Parameter

    Protected Sub New(info As Interfaces.Cad.IParameterInfo, configuration As Interfaces.Cad.IConfiguration, settingEnumValue As Integer)
        MyBase.New(info, configuration)
        _settingEnum = settingEnumValue
    End Sub

    Public ReadOnly Property SettingEnum() As Integer
        Get
            Return _settingEnum
        End Get
    End Property

    Private _settingEnum As Integer

End Class

Public Class EnumSettingParameter
    Inherits SettingParameter

    Private _enumDict As Dictionary(Of String, Integer)
    Private _reverseEnumDict As Dictionary(Of Integer, String)

    Friend Sub New(info As Interfaces.Cad.IParameterInfo, configuration As Interfaces.Cad.IConfiguration, settingEnumValue As Integer, settingEnumType As Type)
        MyBase.New(info, configuration, settingEnumValue)

        Dim t As Type = settingEnumType
        If Not GetType(System.Enum).IsAssignableFrom(t) Then
            Throw New ArgumentException("T must be an enumeration type")
        End If

        Dim names As String() = [Enum].GetNames(t)
        ' Keeps the text after the first underscore and drops a leading "sw"; for example
        ' "swA_swInches" becomes "Inches", and a name with no underscore is kept whole because
        ' IndexOf returns -1.
        Dim usefulNames As System.Collections.Generic.IEnumerable(Of String) = names.Select(Function(s)
                                                                                                Dim spaceIndex As Integer = s.IndexOf("_"c)
                                                                                                Dim useful As String = s.Substring(spaceIndex + 1)
                                                                                                If useful.StartsWith("sw") Then
                                                                                                    useful = useful.Substring(2)
                                                                                                End If
                                                                                                Return useful
                                                                                            End Function)
        Dim values As IEnumerable(Of Integer) = [Enum].GetValues(t).Cast(Of Integer)
        ' Names and values are paired by position, which relies on Enum.GetNames and
        ' Enum.GetValues returning members in the same order.
        Dim query As IEnumerable(Of KeyValuePair(Of String, Integer)) = usefulNames.Zip(values, Function(name, value) New KeyValuePair(Of String, Integer)(name, value))
        ' Lookup by name ignores case; two members whose shortened names match, or two with the
        ' same value in the reverse map, make ToDictionary throw ArgumentException.
        _enumDict = query.ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value, System.StringComparer.CurrentCultureIgnoreCase)
        _reverseEnumDict = _enumDict.ToDictionary(Function(kvp) kvp.Value, Function(kvp) kvp.Key)
    End Sub

    Protected Overrides Function ReadValue() As Interfaces.Cad.ParameterValue
        Dim settingValue As Interfaces.Cad.ParameterValue = Interfaces.Cad.ParameterValue.Empty

        Dim configurationName As String = String.Empty
        If Not (Configuration Is Nothing) Then configurationName = Configuration.Name

        Dim fileDocument As Document = CType(Me.Info.Feature.Document, Document)
        Dim context As DocumentContext = CType(fileDocument.Context, DocumentContext)
        Dim nativeDoc As ISwDMDocument19 = fileDocument.NativeDocument

        Dim swDmSettingInteger As Integer = Common.SettingNames.ToSwDmSettingInteger(Me.SettingEnum)
        ' A negative converted id, or a stored integer that no enum member has, leaves the value
        ' empty; otherwise Expression and EvaluatedValue both hold the shortened name.
        If swDmSettingInteger >= 0 Then
            Dim fsoSettingValue As Integer = nativeDoc.GetSwDmSettingInteger(swDmSettingInteger)
            If _reverseEnumDict.ContainsKey(fsoSettingValue) Then
                settingValue.Expression = _reverseEnumDict.Item(fsoSettingValue)
                settingValue.EvaluatedValue = settingValue.Expression
            End If
        End If

        Return settingValue
    End Function

    Protected Overrides Sub WriteValue(value As Interfaces.Cad.ParameterValue)

    End Sub

End Class
