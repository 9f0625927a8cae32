' Reads one integer setting of the native Document Manager document and exposes it as a parameter
' value. The setting is chosen by the enum value passed to the base class. The evaluated value is
' the raw Integer and the expression is its formatted text.
Imports SolbeLia.Interfaces.Cad
Public Class IntegerSettingParameter
    Inherits SettingParameter
    Private _enumDict As Dictionary(Of String, Integer)
    Private _reverseEnumDict As Dictionary(Of Integer, String)

    Friend Sub New(info As IParameterInfo, configuration As IConfiguration, settingEnumValue As Integer)

        MyBase.New(info, configuration, settingEnumValue)

    End Sub

    Protected Overrides Function ReadValue() As ParameterValue

        Dim value As ParameterValue = ParameterValue.Empty

        Dim propertyValue As String = String.Empty

        Dim configurationName As String = String.Empty
        If Configuration IsNot Nothing Then
            configurationName = Configuration.Name
        End If

        Dim parentDoc = CType(Info.Feature.Document, Document)
        Dim context = CType(parentDoc.Context, DocumentContext)

        Dim document = parentDoc.NativeDocument
        ' The integer comes from the native document of the feature's owning Document, so
        ' Info.Feature.Document must be a Document for the casts above to succeed.
        Dim settingInteger = document.GetSwDmSettingInteger(SettingEnum)

        value.EvaluatedValue = settingInteger
        ' Unlike the boolean setting, this text uses the current culture, so the same value can
        ' format differently on machines with different locales; EvaluatedValue keeps the raw
        ' number.
        value.Expression = settingInteger.ToString(System.Globalization.CultureInfo.CurrentCulture)
        Return value

    End Function

    Protected Overrides Sub WriteValue(value As ParameterValue)

    End Sub

End Class
