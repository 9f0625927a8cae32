' Supplies the "starts with" choice for directory-name rules. It maps to the StartsWith enum value
' and takes its localized entry from the StartsWithOperator path.
Imports SolbeLia.ObveVik

Public Class DirectoryNameStartsWithOperator
  Inherits DirectoryRuleOperator

  Friend Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
    MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.ClassificationSection.Rules.DirectoryRule.StartsWithOperator")
  End Sub

  Public Overrides ReadOnly Property Value As DirectoryRuleSection.DirectoryNameRuleOperator
    Get
      Return DirectoryRuleSection.DirectoryNameRuleOperator.StartsWith
    End Get
  End Property

  ''' <summary>
  ''' Gives the English label used in rule headers, with negated wording when the rule's not flag is
  ''' set.
  ''' </summary>
  Public Overrides Overloads Function ToString(notOperator As Boolean) As String
    If notOperator Then
      Return "Does not start with"
    Else
      Return "Starts with"
    End If
  End Function

End Class
