' Edits ordered lists of name-building elements, for file names and directory names, through
' presenters that sit between the view and the profile sections. RevertChanges builds one element
' presenter per section element. The context menus append new presenters to that list.
' CommitChanges writes the list back into the section: it removes dropped elements, adds new ones
' and restores the order. The editor holds one shared selection, and only the selected element has
' IsEditable set. Elements stays Nothing until RevertChanges has run once.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public MustInherit Class FileNameDefinitionEditorPresenterBase
  Inherits GenericEditorPresenter(Of FileNameDefinitionSectionPresenterBase)

  ''' <summary>
  ''' A header-only list entry; the two subclasses below add the create-new case and the variable
  ''' case.
  ''' </summary>
  Private Class ListItem
    Public Property Header As String
  End Class
  Private Class CreateNewListItem
    Inherits ListItem

    Friend Sub New()
      Header = "Create new variable..."
    End Sub

  End Class
  Private Class VariableListItem
    Inherits ListItem

    Public Property Section As VariableSectionPresenter

    ''' <summary>
    ''' The header joins the parent's header and the variable's header with a backslash, so a parent
    ''' "P" and variable "V" give "P\V".
    ''' </summary>
    Friend Sub New(variableSection As VariableSectionPresenter)
      Header = String.Format("{0}\{1}", variableSection.Parent.Header, variableSection.Header)
      Section = variableSection
    End Sub

    ''' <summary>
    ''' Hashes on the wrapped section, so the hash agrees with Equals below.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
      Return Section.GetHashCode()
    End Function

    ''' <summary>
    ''' Two entries match when they wrap the same section instance, even if they are different
    ''' objects; otherwise reference equality from the base applies.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

      Dim item = TryCast(obj, VariableListItem)

      If item IsNot Nothing AndAlso item.Section Is Section Then
        Return True
      End If

      ' Return default            
      Return MyBase.Equals(obj)
    End Function

  End Class
  Private _previewHelpCommand As ShowHelpTopicCommand
  Private _createNemwPresenter As CreateNewDefinitionElementPresenter
  Private _id As Integer
  ''' <summary>
  ''' Nothing until the first RevertChanges; after that the same collection is cleared and refilled,
  ''' so views bound to it keep the same instance.
  ''' </summary>
  Private _elements As ObjectModel.ObservableCollection(Of DefinitionElementPresenter)
  ''' <summary>
  ''' The one element whose IsEditable is True, or Nothing.
  ''' </summary>
  Private _selectedElement As DefinitionElementPresenter

  Friend Sub New(section As FileNameDefinitionSectionPresenterBase, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    _createNemwPresenter = New CreateNewDefinitionElementPresenter(Me)
    ' Passes a function that asks the section for its "Preview" help topic, rather than a fixed
    ' topic.
    _previewHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("Preview"))
  End Sub

  Public ReadOnly Property PreviewHelpCommand As ShowHelpTopicCommand
    Get
      Return _previewHelpCommand
    End Get
  End Property

  Public ReadOnly Property CreateNewDefinitionElement As CreateNewDefinitionElementPresenter
    Get
      Return _createNemwPresenter
    End Get
  End Property


  Public ReadOnly Property Id As Integer
    Get
      Return _id
    End Get
  End Property


  Public ReadOnly Property Elements As ObjectModel.ObservableCollection(Of DefinitionElementPresenter)
    Get
      Return _elements
    End Get
  End Property

  ''' <summary>
  ''' Switching selection turns editing off on the old element and on for the new one. For example,
  ''' with A selected, setting B makes A read-only and B editable and raises the change. Setting A
  ''' again does nothing.
  ''' </summary>
  Public Property SelectedElement As DefinitionElementPresenter
    Get
      Return _selectedElement
    End Get
    Set(newValue As DefinitionElementPresenter)
      ' The body also runs when the current selection is Nothing, so setting Nothing while nothing
      ' is selected still calls UserMadeChanges and raises the change.
      If (_selectedElement IsNot Nothing AndAlso Not _selectedElement.Equals(newValue)) Or _selectedElement Is Nothing Then
        If _selectedElement IsNot Nothing Then
          _selectedElement.IsEditable = False
        End If

        _selectedElement = newValue


        If _selectedElement Is Nothing Then
          ' Clearing the selection counts as a user change, unlike the direct field resets in
          ' CommitChanges and RevertChanges.
          UserMadeChanges()
        Else
          _selectedElement.IsEditable = True
        End If


        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SelectedElement"))
      End If
    End Set
  End Property
  
  ''' <summary>
  ''' The list is written to the section first: parts deleted from the list are removed, new ones
  ''' are added, and each follows the one before it. Then the base commit runs, and only then is
  ''' the selection dropped and bound views told.
  ''' </summary>
  Protected Overrides Sub CommitChanges()
    Dim section = Me.SectionPresenter.Section
    ' An element of the section is removed when no presenter refers to it by reference. ToList
    ' takes a copy first, so removing elements does not change the sequence being walked.
    For Each e In section.Elements.Where(Function(s) Not _elements.Any(Function(p) p.Element Is s)).ToList()
      e.Remove()
    Next
    Dim previous As FilenameDefinitionElementSection = Nothing
    For Each p In _elements
      ' Presenters made from the menus hold a new element with no parent. This is where that
      ' element joins the section.
      If p.Element.Parent Is Nothing Then section.AddChild(p.Element)
      ' For example, if the list is A, C, B and the section holds A, B, C: C's previous sibling is
      ' B, not A, so C moves after A and the section becomes A, C, B. B then already follows C, so
      ' it stays.
      If previous IsNot Nothing AndAlso p.Element.PreviousSibling() IsNot previous Then p.Element.MoveAfter(previous)
      previous = p.Element
    Next
    MyBase.CommitChanges()

    ' The field is reset directly rather than through the setter, which would call UserMadeChanges
    ' for a Nothing value just after committing.
    If _selectedElement IsNot Nothing Then
      _selectedElement.IsEditable = False
    End If

    _selectedElement = Nothing
    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SelectedElement"))

  End Sub

  Protected Overrides Sub RevertChanges()
    ' The base revert runs first, then the list is rebuilt from the section's current elements.
    MyBase.RevertChanges()
    Dim section = Me.SectionPresenter.Section

    If _elements Is Nothing Then
      _elements = New ObjectModel.ObservableCollection(Of DefinitionElementPresenter)

    End If

    _elements.Clear()
    For Each e In section.Elements
      ' Matching is on the exact runtime type, so an element whose type is not one of the listed
      ' types gets no presenter and does not appear in the list.
      Select Case e.GetType()

        Case GetType(VaultRootSection)
          _elements.Add(New VaultRootPresenter(Me, DirectCast(e, VaultRootSection)))
        Case GetType(ParentValueSection)
          _elements.Add(New ParentValuePresenter(Me, DirectCast(e, ParentValueSection)))

        Case GetType(OriginalValueSection)
          _elements.Add(New OriginalValuePresenter(Me, DirectCast(e, OriginalValueSection)))

        Case GetType(VariableValueSection)
          _elements.Add(New ParameterPresenter(Me, DirectCast(e, VariableValueSection)))

        Case GetType(StringLiteralSection)
          _elements.Add(New StringPresenter(Me, DirectCast(e, StringLiteralSection)))

        Case GetType(SeparatorSection)
          _elements.Add(New SeparatorPresenter(Me, DirectCast(e, SeparatorSection)))
        Case GetType(DirectorySeparatorSection)
          _elements.Add(New DirectorySeparatorPresenter(Me, DirectCast(e, DirectorySeparatorSection)))
        Case GetType(PageNameSection)
          _elements.Add(New PageNamePresenter(Me, DirectCast(e, PageNameSection)))

        Case GetType(PageNumberSection)
          _elements.Add(New PageNumberPresenter(Me, DirectCast(e, PageNumberSection)))

      End Select
    Next

    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Elements"))
    section = Nothing

    ' As in CommitChanges, the selection is dropped without the setter, so reverting does not
    ' itself register a user change.
    If _selectedElement IsNot Nothing Then
      _selectedElement.IsEditable = False
    End If

    _selectedElement = Nothing

    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("SelectedElement"))

  End Sub
  ''' <summary>
  ''' Each concrete editor returns the menu that lists the element kinds it allows.
  ''' </summary>
  Friend MustOverride Function CreateNewDefinitionElementContextMenu() As FileNameDefinitionContextmenuItem


End Class

''' <summary>
''' File-name editor: its menu offers parent value, original value, parameter, string and separator
''' elements.
''' </summary>
Public Class FileNameDefinitionEditorPresenter
  Inherits FileNameDefinitionEditorPresenterBase

  Friend Sub New(section As FileNameDefinitionSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  Friend Overrides Function CreateNewDefinitionElementContextMenu() As FileNameDefinitionContextmenuItem
    Return New CreateFileNameElementContextMenu(Me)
  End Function

End Class

''' <summary>
''' Directory-name editor: its menu offers vault root, parameter, string and directory separator
''' elements.
''' </summary>
Public Class DirectoryNameDefinitionEditorPresenter
      Inherits FileNameDefinitionEditorPresenterBase

      Friend Sub New(section As DirectoryNameDefinitionSectionPresenter, editorClosed As EditorClosedDelegate)
          MyBase.New(section, editorClosed)
      End Sub

      Friend Overrides Function CreateNewDefinitionElementContextMenu() As FileNameDefinitionContextmenuItem
          Return New CreateDirectoryNameElementContextMenu(Me)
      End Function

  End Class

''' <summary>
''' A menu node tied to an editor. The root gets the editor directly, and each child copies it from
''' its parent.
''' </summary>
Public Class FileNameDefinitionContextmenuItem
  Inherits MenuItemPresenterBase
  Private _editor As FileNameDefinitionEditorPresenterBase

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)
    ' A root node takes its service container from the editor and is executable from the start.
    MyBase.New(editor.ServiceContainer)
    _editor = editor
    Me.CanExecute = True
  End Sub

  Friend Sub New(parent As FileNameDefinitionContextmenuItem, localizationPath As String)
    MyBase.New(parent, localizationPath)
    ' The parent's Editor must already be set, because a child keeps whatever its parent holds.
    _editor = parent.Editor
  End Sub

  Public ReadOnly Property Editor As FileNameDefinitionEditorPresenterBase
    Get
      Return _editor
    End Get
  End Property


End Class

Public Class CreateFileNameElementContextMenu
  Inherits FileNameDefinitionContextmenuItem

  ''' <summary>
  ''' Builds the file-name menu by adding one child entry per allowed element kind.
  ''' </summary>
  Public Sub New(editor As FileNameDefinitionEditorPresenterBase)
    MyBase.New(editor)
    Children.Add(New AddParentValueMenuItem(Me))
    Children.Add(New AddOriginalValueMenuItem(Me))
    Children.Add(New AddParameterMenuItem(Me))
    Children.Add(New AddStringMenuItem(Me))
    Children.Add(New AddSeparatorMenuItem(Me))
  End Sub

End Class

Public Class CreateDirectoryNameElementContextMenu
  Inherits FileNameDefinitionContextmenuItem

  ''' <summary>
  ''' Builds the directory-name menu. It shares the parameter and string entries with the file-name
  ''' menu.
  ''' </summary>
  Public Sub New(editor As FileNameDefinitionEditorPresenterBase)
    MyBase.New(editor)
    Children.Add(New AddVaultRootMenuItem(Me))
    Children.Add(New AddParameterMenuItem(Me))
    Children.Add(New AddStringMenuItem(Me))
    Children.Add(New AddDirectorySeparatorMenuItem(Me))
  End Sub

End Class

Public Class AddParentValueMenuItem
  Inherits FileNameDefinitionContextmenuItem


  Friend Sub New(parent As FileNameDefinitionContextmenuItem)
    MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.FileNameDefinitionSection.AddParentValueMenuItem")
    Me.CanExecute = True
  End Sub
  ''' <summary>
  ''' Each add entry follows the same pattern. It appends a new presenter, since inserting at Count
  ''' puts it at the end, then selects it so it becomes editable. Its element has no parent until
  ''' CommitChanges adds it.
  ''' </summary>
  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)


    Dim operand = New ParentValuePresenter(Me.Editor)
    Editor.Elements.Insert(Editor.Elements.Count, operand)
    Editor.SelectedElement = operand
  End Sub

End Class

Public Class AddOriginalValueMenuItem
  Inherits FileNameDefinitionContextmenuItem


  Friend Sub New(parent As FileNameDefinitionContextmenuItem)
    MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.FileNameDefinitionSection.AddOriginalValueMenuItem")
    Me.CanExecute = True
  End Sub
  ''' <summary>
  ''' Appends an original-value element and selects it, as AddParentValueMenuItem does.
  ''' </summary>
  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)


    Dim operand = New OriginalValuePresenter(Me.Editor)
    Editor.Elements.Insert(Editor.Elements.Count, operand)
    Editor.SelectedElement = operand
  End Sub

End Class


Public Class AddDirectorySeparatorMenuItem
  Inherits FileNameDefinitionContextmenuItem


  Friend Sub New(parent As FileNameDefinitionContextmenuItem)
    MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.FileNameDefinitionSection.AddDirectorySeparatorMenuItem")
    Me.CanExecute = True
  End Sub
  ''' <summary>
  ''' Appends a directory separator and selects it, as in the other add entries.
  ''' </summary>
  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)


    Dim operand = New DirectorySeparatorPresenter(Me.Editor)
    Editor.Elements.Insert(Editor.Elements.Count, operand)
    Editor.SelectedElement = operand
  End Sub

End Class

Public Class AddStringMenuItem
  Inherits FileNameDefinitionContextmenuItem


  Friend Sub New(parent As FileNameDefinitionContextmenuItem)
    MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.FileNameDefinitionSection.AddStringMenuItem")
    Me.CanExecute = True
  End Sub
  ''' <summary>
  ''' Appends an empty string literal, shown as "&lt;Empty&gt;", and selects it so its value can be
  ''' typed.
  ''' </summary>
  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)


    Dim operand = New StringPresenter(Me.Editor)
    Editor.Elements.Insert(Editor.Elements.Count, operand)
    Editor.SelectedElement = operand
  End Sub

End Class

Public Class AddParameterMenuItem
  Inherits FileNameDefinitionContextmenuItem


  Friend Sub New(parent As FileNameDefinitionContextmenuItem)
    MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.FileNameDefinitionSection.AddParameterMenuItem")
    Me.CanExecute = True
  End Sub
  ''' <summary>
  ''' Appends a parameter element with no variable chosen yet, shown as "&lt;None&gt;", and selects
  ''' it.
  ''' </summary>
  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)


    Dim operand = New ParameterPresenter(Me.Editor)
    Editor.Elements.Insert(Editor.Elements.Count, operand)
    Editor.SelectedElement = operand
  End Sub

End Class


Public Class AddVaultRootMenuItem
  Inherits FileNameDefinitionContextmenuItem


  Friend Sub New(parent As FileNameDefinitionContextmenuItem)
    MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.FileNameDefinitionSection.AddVaultRootMenuItem")
    Me.CanExecute = True
  End Sub
  ''' <summary>
  ''' Appends a vault-root element and selects it.
  ''' </summary>
  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)


    Dim operand = New VaultRootPresenter(Me.Editor)
    Editor.Elements.Insert(Editor.Elements.Count, operand)
    Editor.SelectedElement = operand
  End Sub

End Class

Public Class AddSeparatorMenuItem
  Inherits FileNameDefinitionContextmenuItem


  Friend Sub New(parent As FileNameDefinitionContextmenuItem)
    MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.FileNameDefinitionSection.AddSeparatorMenuItem")
    Me.CanExecute = True
  End Sub
  ''' <summary>
  ''' Appends an empty separator and selects it.
  ''' </summary>
  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)


    Dim operand = New SeparatorPresenter(Me.Editor)
    Editor.Elements.Insert(Editor.Elements.Count, operand)
    Editor.SelectedElement = operand
  End Sub

End Class

''' <summary>
''' Wraps the file-names section in the generic editor with no behaviour of its own.
''' </summary>
Public Class FileNamesEditorPresenter
  Inherits GenericEditorPresenter(Of FileNamesSectionPresenter)

  Friend Sub New(section As FileNamesSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class

''' <summary>
''' Wraps the directory-names section in the generic editor with no behaviour of its own.
''' </summary>
Public Class DirectoryNamesEditorPresenter
  Inherits GenericEditorPresenter(Of DirectoryNamesSectionPresenter)

  Friend Sub New(section As DirectoryNamesSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub
End Class

Public Class SeparatorPresenter
  Inherits DefinitionElementPresenter(Of SeparatorSection)

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, e As SeparatorSection)
    MyBase.New(editor, e)
    ' The display name is computed at once, so a loaded separator shows its stored value.
    UpdateDisplayName()
  End Sub

  
  ''' <summary>
  ''' Wraps a new separator section. It has no parent until the editor commits.
  ''' </summary>
  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)
    Me.New(editor, New SeparatorSection())
  End Sub

  Public Property Value As String
    Get
      Return Element.Value
    End Get
    Set(value As String)
      ' Assigning the same value does nothing, so it neither refreshes the name nor marks the
      ' editor changed.
      If Element.Value <> value Then
        Element.Value = value
        UpdateDisplayName()
        UserMadeChanges()
      End If
    End Set
  End Property

  Protected Overrides Sub UpdateDisplayName()
    MyBase.UpdateDisplayName()
    ' A Nothing or empty value shows as "<Empty>"; any other value shows as it is.
    If Not String.IsNullOrEmpty(Me.Element.Value) Then
      Me.DisplayName = Me.Value
    Else
      Me.DisplayName = "<Empty>"
    End If
  End Sub
End Class

Public Class StringPresenter
  Inherits DefinitionElementPresenter(Of StringLiteralSection)

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)

    ' New string elements start from a new literal section with no parent.
    Me.New(editor, New StringLiteralSection())
  End Sub

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, e As StringLiteralSection)
    MyBase.New(editor, e)
    UpdateDisplayName()
  End Sub

  Public Property Value As String
    Get
      Return Element.Value
    End Get
    Set(value As String)

      ' Changes only when the value differs, the same rule SeparatorPresenter uses.
      If Element.Value <> value Then
        Element.Value = value
        UpdateDisplayName()
        UserMadeChanges()
      End If
    End Set
  End Property

  Protected Overrides Sub UpdateDisplayName()
    MyBase.UpdateDisplayName()
    ' Non-empty text is shown in double quotes, so ab shows as "ab"; empty or Nothing shows
    ' "<Empty>".
    If Not String.IsNullOrEmpty(Me.Element.Value) Then
      Me.DisplayName = """" & Me.Value & """"
    Else
      Me.DisplayName = "<Empty>"
    End If

  End Sub
End Class

Public Class ParentValuePresenter
  Inherits DefinitionElementPresenter(Of ParentValueSection)

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)

    ' Parent-value elements have no editable value, so the display name is fixed.
    Me.New(editor, New ParentValueSection)
  End Sub

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, p As ParentValueSection)
    MyBase.New(editor, p)
    DisplayName = "{Parent Value}"
  End Sub


End Class

''' <summary>
''' Neither menu here creates page-name elements, so in this code they enter the list only when
''' RevertChanges finds one in the section.
''' </summary>
Public Class PageNamePresenter
  Inherits DefinitionElementPresenter(Of PageNameSection)

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)

    Me.New(editor, New PageNameSection())
  End Sub

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, p As PageNameSection)
    MyBase.New(editor, p)
    DisplayName = "{Page Name}"
  End Sub


End Class


''' <summary>
''' As with page names, page-number elements enter the list only through RevertChanges here.
''' </summary>
Public Class PageNumberPresenter
  Inherits DefinitionElementPresenter(Of PageNumberSection)

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)

    Me.New(editor, New PageNumberSection())
  End Sub

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, p As PageNumberSection)
    MyBase.New(editor, p)
    DisplayName = "{Page Number}"
  End Sub


End Class

Public Class DirectorySeparatorPresenter
  Inherits DefinitionElementPresenter(Of DirectorySeparatorSection)

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)
    Me.New(editor, New DirectorySeparatorSection())
  End Sub

  ''' <summary>
  ''' Always shown as a single backslash.
  ''' </summary>
  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, ds As DirectorySeparatorSection)
    MyBase.New(editor, ds)
    DisplayName = "\"
  End Sub
End Class

Public Class OriginalValuePresenter
  Inherits DefinitionElementPresenter(Of OriginalValueSection)

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)

    Me.New(editor, New OriginalValueSection())
  End Sub

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, o As OriginalValueSection)
    MyBase.New(editor, o)
    ' Fixed display name, as for parent values.
    DisplayName = "{Original Value}"
  End Sub

End Class

Public Class ParameterPresenter
  Inherits DefinitionElementPresenter(Of VariableValueSection)
  Private _selectedVariable As SelectedSectionProperty(Of VariableSection)

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase)
    Me.New(editor, New VariableValueSection)
  End Sub

  Friend Sub New(editor As FileNameDefinitionEditorPresenterBase, p As VariableValueSection)
    MyBase.New(editor, p)

    ' The property must exist before UpdateDisplayName, which reads _selectedVariable.Value.
    CreateSelectedVariableProperty()
    UpdateDisplayName()

  End Sub
  Private Sub CreateSelectedVariableProperty()

    ' When a variable is chosen, the callback writes it into the element's Parameter, refreshes
    ' the name and marks the editor changed. The other functions list every variable of the
    ' profile root, create a new variable section for this editor's section, read the element's
    ' current "Parameter" value, and wrap a variable in a SelectedVariable.
    _selectedVariable = New SelectedSectionProperty(Of VariableSection)(ServiceContainer,
            Sub()
              Me.Element.Parameter = _selectedVariable.SelectedSection
              UpdateDisplayName()
              UserMadeChanges()
            End Sub,
            AddressOf FilenameEditor.ProfileEditorModePresenter.RequestEditorForNewSection,
            Function() FilenameEditor.ProfileEditorModePresenter.Mode.Profile.Root.Variables.AllVariables,
            Function(where) FilenameEditor.ProfileEditorModePresenter.Mode.CreateNewVariableSection(FilenameEditor.SectionPresenter.Section, where),
            Function() Me.Element.Property("Parameter").Value,
            Function(p) False,
            Nothing,
            Function(var) New SelectedVariable(Me.ServiceContainer, var),
            Nothing,
            Nothing)

    ' Called right after construction, before the property is exposed through SelectedVariable.
    _selectedVariable.CreateSections()
  
  End Sub

  Public ReadOnly Property SelectedVariable As SelectedSectionProperty(Of VariableSection)
    Get
      Return _selectedVariable
    End Get
  End Property

  ''' <summary>
  ''' The flag is read from and written to the element, so it is saved with the definition.
  ''' </summary>
  Public Property UseParentValueWhenEmpty As Boolean
    Get
      Return Element.UseParentValueWhenEmpty
    End Get
    Set(value As Boolean)
      ' Only a real change refreshes the display name and marks the editor changed.
      If Element.UseParentValueWhenEmpty <> value Then
        Element.UseParentValueWhenEmpty = value
        UpdateDisplayName()
        UserMadeChanges()
      End If
    End Set
  End Property

  Protected Overrides Sub UpdateDisplayName()
    MyBase.UpdateDisplayName()
    ' With no variable selected the element shows "<None>"; a variable named Width shows as
    ' "{Width}".
    Dim selected = TryCast(_selectedVariable.Value, SelectedVariable)
    If selected Is Nothing Then
      Me.DisplayName = "<None>"
    Else
      If String.IsNullOrEmpty(selected.Section.Name) Then
        Me.DisplayName = selected.Section.Name
      Else
        Me.DisplayName = "{" & selected.Section.Name & "}"
      End If
    End If
  End Sub
End Class
