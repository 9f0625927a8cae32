Imports SolbeLia.ObveVik

''' <summary>
''' Makes the value editor of a feature setting: a FeatureSettingValueEditor(Of T) for the setting's
''' value type.
''' </summary>
Public Class FeatureSettingValueEditor
    Inherits FeatureSettingValueEditorBase

    Friend Sub New(parentEditor As EditorPresenter, settingFeature As FeatureSettingSectionBase)
        MyBase.New(parentEditor, settingFeature)
    End Sub

    Public Shared Function Create(parentEditor As EditorPresenter, settingFeature As FeatureSettingSectionBase) As FeatureSettingValueEditorBase
        Dim valueEditor = New FeatureSettingValueEditor(parentEditor, settingFeature)
        Dim editorType = GetType(FeatureSettingValueEditor(Of )).MakeGenericType(settingFeature.ValueType)
        Return CType(Activator.CreateInstance(editorType, valueEditor, settingFeature), FeatureSettingValueEditorBase)
    End Function

End Class
