' Context-menu entry whose children are the classifications that contain the selected variable,
' variable group or variable input, with one removal item per classification. Candidates come from
' the enclosing properties mode section when there is one, and otherwise from the root's
' classifications. They are then narrowed to classifications holding a reference to the selected
' section. The entry is enabled only when at least one child exists, and Update rebuilds the list.
Imports SolbeLia.ObveVik

Public Class RemoveFromClassificationContextMenu
  Inherits ProfileSectionContextMenuItem

  Friend Sub New(parent As ProfileSectionContextMenuItem)
    MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.RemoveFromClassificationMenuItem")
    CreateChildren()
    If Children.Count > 0 Then
      CanExecute = True
    Else
      CanExecute = False
    End If
  End Sub

  Public Overrides ReadOnly Property IconResourceKey As Type
    Get
      Return GetType(ClassificationSectionBase)
    End Get
  End Property

  Private Sub CreateChildren()
    Dim classifications As IEnumerable(Of ClassificationSectionBase)

    Dim propertiesMode = SectionPresenter.Section.FindParent(Of PropertiesModeSection)()

    ' With no properties mode ancestor and no root section there is nothing to search, so no
    ' children are added and the entry stays disabled.
    If propertiesMode Is Nothing Then
      If SectionPresenter.Section.RootSection Is Nothing Then
        Exit Sub
      End If
      classifications = SectionPresenter.Section.RootSection.Classifications.FindChildren(Of ClassificationSectionBase)()
    Else
      classifications = propertiesMode.FindChildren(Of ClassificationSectionBase)()
    End If

    ' For any other section type the candidate list is left unfiltered, so every classification in
    ' scope gets an item.
    If TypeOf SectionPresenter.Section Is VariableGroupSection Then
      Dim variableGroup = CType(SectionPresenter.Section, VariableGroupSection)
      ' References are compared by identity with Is, and each match is mapped back to the
      ' classification that owns it.
      Dim allClassificationVariableGroups = classifications.SelectMany(Function(c) c.FindChildren(Of ClassificationVariableGroupSection).Where(Function(vg) vg.VariableGroup Is variableGroup))
      classifications = allClassificationVariableGroups.Select(Function(vg) vg.FindParent(Of ClassificationSectionBase))

    ElseIf TypeOf SectionPresenter.Section Is VariableSection Then
      Dim variable = CType(SectionPresenter.Section, VariableSection)
      Dim allClassificationVariables = classifications.SelectMany(Function(c) c.FindChildren(Of ClassificationVariableSection).Where(Function(cv) cv.Variable Is variable))
      classifications = allClassificationVariables.Select(Function(v) v.FindParent(Of ClassificationSectionBase))

    ElseIf TypeOf SectionPresenter.Section Is VariableInputSection Then
      Dim variableInput = CType(SectionPresenter.Section, VariableInputSection)
      ' An input is matched through the variable it points to, so it yields the same
      ' classifications as that variable.
      Dim allClassificationVariables = classifications.SelectMany(Function(c) c.FindChildren(Of ClassificationVariableSection).Where(Function(cv) cv.Variable Is variableInput.Variable))
      classifications = allClassificationVariables.Select(Function(v) v.FindParent(Of ClassificationSectionBase))

    End If

    ' Distinct removes repeats when one classification holds several matching entries.
    For Each classification In classifications.Distinct
      Children.Add(New RemoveFromClassificationContextMenuItem(Me, classification))
    Next


  End Sub

  Public Overrides Sub Update()
    MyBase.Update()
    ' Clearing first keeps repeated updates from stacking duplicate items.
    Children.Clear()
    CreateChildren()
    CanExecute = Children.Count > 0

  End Sub


End Class
