' Typed layer over RulePresenter that exposes the rule as its concrete section type. It reports
' that type, rather than the base rule type, as the icon resource key.
Imports SolbeLia.ObveVik

Public MustInherit Class RulePresenter(Of T As ClassificationRuleSectionBase)
  Inherits RulePresenter

  Friend Sub New(classificationEditor As ClassificationEditorPresenter, localizationPath As String, rule As T)
    MyBase.New(classificationEditor, localizationPath, rule)
  End Sub

  Friend Overloads ReadOnly Property Rule As T
    Get
      Return MyBase.Rule
    End Get
  End Property

  Public Overrides ReadOnly Property IconResourceKey As Type
    Get
      Return GetType(T)
    End Get
  End Property

End Class
