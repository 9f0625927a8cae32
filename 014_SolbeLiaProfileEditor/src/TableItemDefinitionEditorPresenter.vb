' Editor presenter for a table item definition section that swaps the generic editor for its
' inherit-from property for a picker of other definitions in the same item table. On revert the
' picker is built anew from the section and bindings are told. On commit, after the base commit,
' the picker's selection is written back into the section. Only RevertChanges creates the picker,
' so it must run before CommitChanges or InheritFrom is read.
Imports System.ComponentModel

Public Class TableItemDefinitionEditorPresenter
  Inherits GenericEditorPresenter(Of TableItemDefinitionSectionPresenter)
  Friend Sub New(section As TableItemDefinitionSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  Private _inheritFrom As SelectedSectionProperty(Of ObveVik.TableItemDefinitionSection)
  Public ReadOnly Property InheritFrom As SelectedSectionProperty(Of ObveVik.TableItemDefinitionSection)
    Get
      Return _inheritFrom
    End Get
  End Property

  Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
    ' The inherit-from property gets its own picker, so its generic editor is hidden.
    If {
      NameOf(ObveVik.TableItemDefinitionSection.InheritFromTableItemDefinition)}.Contains(editor.Property.PropertyInfo.Name) Then
      Return False
    ElseIf editor.Property.PropertyInfo.Name = NameOf(ObveVik.TableItemDefinitionSection.CreateItemActivity) Then
      If SectionPresenter.Section.CreateItemActivity Is Nothing Then
        Return False
      Else
        Return True
      End If
    Else
      Return MyBase.IncludeEditor(editor)
    End If
  End Function
  Private Function CreateInheritFromProperty() As SelectedSectionProperty(Of ObveVik.TableItemDefinitionSection)
    ' The choices are a Nothing entry first, so the selection can be left empty, then every other
    ' definition in the enclosing item table; the section itself is excluded, so a definition
    ' cannot inherit from itself.
    Dim getAvailableSections = Function() As IEnumerable(Of ObveVik.TableItemDefinitionSection)
                                 Dim result = New List(Of ObveVik.TableItemDefinitionSection)
                                 result.Add(Nothing)
                                 Dim items = SectionPresenter.Section.FindParent(Of ObveVik.ItemTableSection)()
                                 result.AddRange(items.FindChildren(Of ObveVik.TableItemDefinitionSection)(Nothing).Except({SectionPresenter.Section}))
                                 Return result
                               End Function

    ' Each choice is labelled with its section's name, read when the label is asked for.
    Dim selectedSectionAsString = Function(section As ObveVik.TableItemDefinitionSection) New SelectedSection(Of ObveVik.TableItemDefinitionSection)(SectionPresenter.ServiceContainer, section, Function() section.Name)

    ' The current selection is identified by the parent definition's Id, or Nothing when no parent
    ' is set.
    Dim getSelectedSection As Func(Of String) = Function()
                                                  If SectionPresenter.Section.InheritFromTableItemDefinition IsNot Nothing Then
                                                    Return SectionPresenter.Section.InheritFromTableItemDefinition.Id
                                                  Else
                                                    Return Nothing
                                                  End If
                                                End Function

    Dim [property] = New SelectedSectionProperty(Of ObveVik.TableItemDefinitionSection)(ServiceContainer,
                                                                                                      AddressOf UserMadeChanges, Nothing, getAvailableSections, Nothing,
                                                                                                      getSelectedSection, AddressOf ProfileEditorModePresenter.TrySetSelectedProfileSection, Nothing,
                                                                                                      selectedSectionAsString, Nothing, Nothing)

    [property].CreateSections()

    Return [property]
  End Function

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    SectionPresenter.Section.InheritFromTableItemDefinition = _inheritFrom.SelectedSection
  End Sub

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    ' A fresh picker discards any unsaved selection and starts again from the section's current
    ' parent.
    _inheritFrom = CreateInheritFromProperty()
    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(InheritFrom)))
  End Sub

End Class
