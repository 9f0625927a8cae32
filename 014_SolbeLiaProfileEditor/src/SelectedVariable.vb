' Labels a variable section in the profile editor by its group and name, using a translated label
' when the parent is the root's default group.
Imports SolbeLia.ProfileEditor.Settings
Imports SolbeLia.ObveVik

Public Class SelectedVariable
  Inherits SelectedSection(Of VariableSection)

  Friend Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As VariableSection)
    MyBase.New(serviceContainer, section)
  End Sub

  Public Overrides ReadOnly Property Header As String
    Get
      Dim group = DirectCast(Section.Parent, VariableGroupSection)
      Dim groupName As String
      ' This is a reference comparison, so only that exact default group instance gets the
      ' translated label.
      If group Is Section.RootSection.Variables.DefaultGroup Then
        groupName = ServiceContainer.GetService(Of Interfaces.Application.ITranslationProvider).Translate("Modes.ProfileEditorMode.ProfileSections.ByType.DefaultVariableGroupSection.Header")
      Else
        groupName = group.DisplayName
      End If

      ' Group Audio and variable Volume give Audio\Volume; VB strings have no escapes, so the
      ' backslash is literal.
      Return String.Format("{0}\{1}", groupName, Section.Name)
    End Get
  End Property

  Public ReadOnly Property DisplayName() As String
    Get
      Return Section.Name
    End Get
  End Property
End Class
