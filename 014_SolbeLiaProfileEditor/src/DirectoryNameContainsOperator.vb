' Supplies the "contains" choice for directory-name rules. It maps to the Contains enum value and
' takes its localized entry from the ContainsOperator path.
Imports SolbeLia.ObveVik

Public Class DirectoryNameContainsOperator
  Inherits DirectoryRuleOperator

  Friend Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
    MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.ClassificationSection.Rules.DirectoryRule.ContainsOperator")
  End Sub

  Public Overrides ReadOnly Property Value As DirectoryRuleSection.DirectoryNameRuleOperator
    Get
      Return DirectoryRuleSection.DirectoryNameRuleOperator.Contains
    End Get
  End Property

  ''' <summary>
  ''' Gives the English label used in rule headers, with negated wording when the rule's not flag is
  ''' set.
  ''' </summary>
  Public Overrides Overloads Function ToString(notOperator As Boolean) As String
    If notOperator Then
      Return "Does not contain"
    Else
      Return "Contains"
    End If
  End Function

End Class
