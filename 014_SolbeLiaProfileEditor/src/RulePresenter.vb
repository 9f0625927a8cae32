' Base presenter for one classification rule, holding the rule section and its owning
' classification editor. Header starts as translated text and is then rebuilt by each subclass's
' UpdateHeader. The shared NotOperator and UseParent flags live on the rule itself and, like the
' subclass setters, refresh the header and report changes to the editor.
Imports SolbeLia.ObveVik

Public MustInherit Class RulePresenter
  Inherits Library.PresenterBase

  Private _rule As ClassificationRuleSectionBase
  Private _classificationEditor As ClassificationEditorPresenter

  Private _typeName As String
  Private _header As String

  Friend Sub New(classificationEditor As ClassificationEditorPresenter, localizationPath As String, rule As ClassificationRuleSectionBase)
    MyBase.New(classificationEditor.ServiceContainer)

    ' This comes from the localization path plus ".Header" and stays until a subclass calls
    ' UpdateHeader.
    _header = Translate(ServiceContainer, $"{localizationPath}.Header")
    _classificationEditor = classificationEditor
    _rule = rule
  End Sub


  Protected Shared Function Translate(serviceContainer As Interfaces.Application.IServiceContainer, path As String) As String
    ' Looks up the translation provider from the container on every call.
    Return serviceContainer.GetService(Of Interfaces.Application.ITranslationProvider).Translate(path)
  End Function

  Public ReadOnly Property Rule As ClassificationRuleSectionBase
    Get
      Return _rule
    End Get
  End Property

  Public ReadOnly Property ClassificationEditor As ClassificationEditorPresenter
    Get
      Return _classificationEditor
    End Get
  End Property

  Public ReadOnly Property ProfileEditorModePresenter As ProfileEditorModePresenter
    Get
      Return _classificationEditor.ProfileEditorModePresenter
    End Get
  End Property

  Public Property TypeName As String
    Get
      Return _typeName
    End Get
    Set(value As String)
      _typeName = value
      ' Raises PropertyChanged with the property's name after every assignment, even when the
      ' value is unchanged.
      OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(TypeName)))
    End Set
  End Property


  Public Property Header As String
    Get
      Return _header
    End Get
    Protected Set(value As String)
      _header = value
      OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(Header)))
    End Set
  End Property


  Public Overridable ReadOnly Property IconResourceKey As Type
    Get
      Return GetType(ClassificationRuleSectionBase)
    End Get
  End Property


  Public Property NotOperator As Boolean
    Get
      Return Rule.NotOperator
    End Get
    Set(value As Boolean)
      Rule.NotOperator = value
      UpdateHeader()
      ClassificationEditor.UserMadeChanges()
    End Set
  End Property

  Public Property UseParent As Boolean
    Get
      Return Rule.UseParent
    End Get
    Set(value As Boolean)
      Rule.UseParent = value
      UpdateHeader()
      ClassificationEditor.UserMadeChanges()
    End Set
  End Property

  ''' <summary>
  ''' Subclasses set Header and TypeName from the rule's current state; this is called after every
  ''' change to the rule.
  ''' </summary>
  Protected MustOverride Sub UpdateHeader()

End Class
