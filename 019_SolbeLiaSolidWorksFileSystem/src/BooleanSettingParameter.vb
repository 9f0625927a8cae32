' Reads one boolean setting of the native Document Manager document and exposes it as a parameter
' value. The setting is chosen by the enum value passed to the base class. The evaluated value is
' the Boolean itself and the expression is its text form.
Imports SolbeLia.Interfaces.Cad
Public Class BooleanSettingParameter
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
        ' The toggle comes from the native document of the feature's owning Document, so
        ' Info.Feature.Document must be a Document or the cast above throws.
        Dim isTrue = document.GetSwDmSettingToggle(SettingEnum)

        value.EvaluatedValue = isTrue
        ' The expression is always "True" or "False", whatever the machine locale.
        value.Expression = isTrue.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Return value

    End Function

    Protected Overrides Sub WriteValue(value As ParameterValue)

    End Sub

End Class
