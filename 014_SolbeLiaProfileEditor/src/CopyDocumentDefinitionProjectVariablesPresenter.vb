' Tree node for a copy-document definition's project-variables section, with no behaviour beyond
' the generic base presenter.
Imports SolbeLia.ObveVik

Public Class CopyDocumentDefinitionProjectVariablesPresenter
  Inherits ProfileSectionPresenter(Of CopyDocumentDefinitionProjectVariablesSection)

  Friend Sub New(parent As ProfileSectionPresenter, section As CopyDocumentDefinitionProjectVariablesSection)
    MyBase.New(parent, section)
  End Sub

End Class
