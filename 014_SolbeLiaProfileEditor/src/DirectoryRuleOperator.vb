' Base for directory-name rule operators shown as combo box items, with one shared instance per
' operator. AllOperators must run before ValueStartsWith, ValueContains or FromEnum are read,
' because those only return the shared fields it fills and give Nothing until then. Each subclass
' supplies the enum value it stands for and its label.
Imports SolbeLia.ObveVik

Public MustInherit Class DirectoryRuleOperator
  Inherits ComboBoxItem

  ''' <summary>
  ''' Created once by AllOperators; the container passed on any later call is not used.
  ''' </summary>
  Private Shared _valueStartsWith As DirectoryNameStartsWithOperator
  Private Shared _valueContains As DirectoryNameContainsOperator

  Public Shared Function AllOperators(serviceContainer As Interfaces.Application.IServiceContainer) As IEnumerable(Of DirectoryRuleOperator)

    If _valueStartsWith Is Nothing Then
      _valueStartsWith = New DirectoryNameStartsWithOperator(serviceContainer)
    End If

    If _valueContains Is Nothing Then
      _valueContains = New DirectoryNameContainsOperator(serviceContainer)
    End If

    Return New DirectoryRuleOperator() {
              ValueStartsWith,
              ValueContains
          }
  End Function

  Protected Sub New(serviceContainer As Interfaces.Application.IServiceContainer, localizationPath As String)
    MyBase.New(serviceContainer, localizationPath)
  End Sub

  Public Shared ReadOnly Property ValueStartsWith As DirectoryNameStartsWithOperator
    Get
      Return _valueStartsWith
    End Get
  End Property

  Public Shared ReadOnly Property ValueContains As DirectoryNameContainsOperator
    Get
      Return _valueContains
    End Get
  End Property

  Public MustOverride ReadOnly Property Value As DirectoryRuleSection.DirectoryNameRuleOperator

  Public MustOverride Overloads Function ToString(notOperator As Boolean) As String

  ''' <summary>
  ''' Any value other than Contains, StartsWith included, maps to the starts-with instance.
  ''' </summary>
  Public Shared Function FromEnum(value As DirectoryRuleSection.DirectoryNameRuleOperator) As DirectoryRuleOperator
    Select Case value
      Case DirectoryRuleSection.DirectoryNameRuleOperator.Contains
        Return ValueContains
      Case Else
        Return ValueStartsWith
    End Select
  End Function

End Class
