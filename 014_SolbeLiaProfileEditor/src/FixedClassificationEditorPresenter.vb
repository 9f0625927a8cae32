' Editor presenter for fixed classification sections. It narrows the base presenter's section to
' the fixed type and leaves out the editors for file-name and directory-name definition sections.
Imports SolbeLia.ObveVik

Public Class FixedClassificationEditorPresenter
  Inherits ClassificationEditorPresenterBase(Of FixedClassificationSection)

  Friend Sub New(section As ClassificationSectionPresenterBase(Of FixedClassificationSection), editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  Public Overloads ReadOnly Property SectionPresenter As FixedClassificationSectionPresenter
    Get
      Return MyBase.SectionPresenter
    End Get
  End Property

  ''' <summary>
  ''' Read through the section presenter on each access, so it follows any change to the section's
  ''' Id.
  ''' </summary>
  Public ReadOnly Property Id As String
    Get
      Return SectionPresenter.Section.Id
    End Get
  End Property
  Protected Overrides Function GetExcludedPropertyEditorTypes() As IEnumerable(Of Type)
    Return {
      GetType(FileNameDefinitionSection),
      GetType(DirectoryNameDefinitionSection)}
  End Function
End Class
