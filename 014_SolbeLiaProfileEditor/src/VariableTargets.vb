''' <summary>
''' Combo box entries for where a variable is stored, with one shared instance for each target:
''' custom property, summary info and material. FromParameterPath maps a parameter path to its
''' target by comparing the text after the first "@" with each target's FeatureName, and it falls
''' back to CustomProperty. Each subclass builds the editor presenter that matches its target.
''' </summary>
Public MustInherit Class VariableTargetComboBoxItem
    Inherits ComboBoxItem

    Friend MustOverride ReadOnly Property FeatureName As String
    ''' <summary>
    ''' Filled on the first read of AllVariableTargets from the shared fields below. Later reads
    ''' return the same array.
    ''' </summary>
    Private Shared _allTargets As VariableTargetComboBoxItem()

    Public Shared ReadOnly CustomProperty As New CustomPropertyVariableTarget

    Public Shared ReadOnly SummaryInfo As New SummaryInfoVariableTarget

    Public Shared ReadOnly Material As New MaterialVariableTarget

    Protected Sub New(localizationPath As String)
        MyBase.New(localizationPath)
    End Sub

    Friend Shared Function FromParameterPath(path As String) As VariableTargetComboBoxItem
        ' A path that is null, empty or has no "@" falls back to CustomProperty.
        If String.IsNullOrEmpty(path) OrElse Not path.Contains("@") Then Return CustomProperty

        ' For example, "Title@SummaryInfo" yields "SummaryInfo", which matches
        ' SummaryInfoVariableTarget. Everything after the first "@" is kept, so "a@b@c" yields
        ' "b@c", which matches nothing.
        Dim targetFeatureName = path.Substring(path.IndexOf("@") + 1)

        For Each target In AllVariableTargets
            If target.FeatureName = targetFeatureName Then Return target
        Next

        ' A feature name that matches no target also falls back to CustomProperty instead of
        ' failing.
        Return CustomProperty
    End Function

    Public Shared ReadOnly Property AllVariableTargets As IEnumerable(Of VariableTargetComboBoxItem)
        Get
            If _allTargets Is Nothing Then
                _allTargets = {CustomProperty, SummaryInfo, Material}
            End If
            Return _allTargets
        End Get
    End Property

End Class

Public Class CustomPropertyVariableTarget
    Inherits VariableTargetComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTargets.CustomPropertyVariableTarget")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New CustomPropertyEditorPresenter(parent)
    End Function

    Friend Overrides ReadOnly Property FeatureName As String
        Get
            Return "CustomProperties"
        End Get
    End Property
End Class

Public Class SummaryInfoVariableTarget
    Inherits VariableTargetComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTargets.SummaryInfoVariableTarget")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New SummaryInfoEditorPresenter(parent)
    End Function

    Friend Overrides ReadOnly Property FeatureName As String
        Get
            Return "SummaryInfo"
        End Get
    End Property
End Class

Public Class MaterialVariableTarget
    Inherits VariableTargetComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTargets.MaterialVariableTarget")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New MaterialEditorPresenter(parent)
    End Function

    Friend Overrides ReadOnly Property FeatureName As String
        Get
            ' FromParameterPath compares the text after "@" with this string to pick the material
            ' target.
            Return "ObveVikMaterialData"
        End Get
    End Property
End Class
