' Context-menu command that adds a new variable input under the current section. When run, it
' records the creation in usage tracking and adds a user-defined feature section to the mode's
' default target feature. It then adds a variable with a text type and a custom-property target to
' the root's default variable group, and a variable input under the current section that is linked
' to that variable. Finally it rebuilds the mode and opens the editor for the new input.
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor.UsageProxy

Public Class AddVariableInputMenuItem
  Inherits AddChildSectionMenuItem(Of VariableInputSection)

#Region "Construction"

  Friend Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String, variableType As Type)
    MyBase.New(parent, localizationPath)
    CanExecute = True
    ' The stored type serves three purposes: it is the usage name, it forms the new feature's
    ' name, and it is the menu icon key.
    _variableType = variableType
  End Sub

#End Region

#Region "Methods"

  Protected Overrides Sub DoExecute(parameter As Object)
    UsageProxy.ProfileEditor.ProfileSections.SectionCreated(_variableType.Name.ToString)
    SectionPresenter.IsExpanded = True

    Dim userDefinedFeature = SectionPresenter.ProfileEditorModePresenter.Mode.GetDefaultTargetFeature(SectionPresenter.Section)
    Dim newInputSection = userDefinedFeature.AddChild(Of UserDefinedFeatureSection)()
    ' For example, a type named Length produces a feature section named "New Length".
    newInputSection.Name = $"New {_variableType.Name}"

    Dim newVariable = SectionPresenter.Section.RootSection.Variables.DefaultGroup.AddChild(Of VariableSection)(Function() newInputSection)
    newVariable.AddChild(Of TextVariableTypeSection)(Function() newInputSection)


    newVariable.AddChild(Of CustomPropertyVariableTargetSection)(Function() newInputSection)

    Dim newInput As VariableInputSection = SectionPresenter.Section.AddChild(Of VariableInputSection)(Function() newInputSection)
    newInput.Variable = newVariable

    Dim presenter = Me.ProfileEditorModePresenter

    ' The mode is rebuilt only after every new section is in place, and before the editor is
    ' requested for the new input.
    presenter.Mode.Rebuild()

    presenter.RequestEditorForExistingSection(newInput, False)
  End Sub

#End Region

#Region "Properties"

  Public Overrides ReadOnly Property IconResourceKey As Type
    Get
      Return _variableType
    End Get
  End Property

  Dim _variableType As Type

#End Region

End Class
