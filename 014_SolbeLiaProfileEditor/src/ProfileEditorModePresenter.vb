' Backs the profile editor's pickers that let a definition refer to another profile section by Id.
' SelectedSectionProperty keeps an observable item list with a None entry first, then one wrapper
' per candidate section, and a CreateNew entry last when it can create sections. Its Value sets
' the stored reference and, through the "Value" change event, whether EditSelectedItemCommand is
' enabled. Picking CreateNew creates a section and opens its editor; on save the new item is kept,
' on cancel the section is removed and the earlier choice comes back. The editor presenters build
' these pickers from the profile's root sections and rebuild them on revert, and the activity
' editors copy the picked Id back on commit.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik
Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Picker item for a file-name definition; it exposes the wrapped section's Id and uses the
''' section's ToString text as the header shown in the list.
''' </summary>
Public Class SelectedFileNameDefinition
  Inherits SelectedSection(Of FileNameDefinitionSectionBase)

  Friend Sub New(section As FileNameDefinitionSectionBase)
    MyBase.New(section)
  End Sub

  Public ReadOnly Property Id As String
    Get
      Return Me.Section.Id
    End Get
  End Property

  Public Overrides ReadOnly Property Header As String
    Get
      Return Me.Section.ToString
    End Get
  End Property
End Class

''' <summary>
''' Observable model of one reference picker over sections of type T; all section access goes
''' through the delegates given to a constructor, so the same class serves lists held anywhere in
''' the profile.
''' </summary>
Public Class SelectedSectionProperty(Of T As ProfileSection)
  Implements System.ComponentModel.INotifyPropertyChanged

  ''' <summary>
  ''' Takes the section operations as delegates. When no item factory is given, items are built by
  ''' reflection as SelectedSection(Of T), which needs a constructor taking T. When no remover is
  ''' given, cancelling a new section calls the section's own Remove. A Nothing createSection leaves
  ''' out the CreateNew entry.
  ''' </summary>
  Friend Sub New(userMadeChanges As Action,
                 requestEditor As Action(Of ProfileSection, EditorClosedDelegate),
                getSections As Func(Of IEnumerable(Of T)),
                createSection As Func(Of T),
                 Optional removeSection As Action(Of T) = Nothing,
                 Optional createSectionItem As Func(Of T, SelectedSection(Of T)) = Nothing,
                 Optional onNewSectionCreated As Action(Of SelectedSection(Of T)) = Nothing)

    _requestEditor = requestEditor
    _userMadeChanges = userMadeChanges
    _getSections = getSections
    _createSection = createSection

    _removeSection = removeSection
    _editCommand = New EditSelectedItemCommand(Of T)(Me)
    If createSectionItem Is Nothing Then
      _createSectionItem = AddressOf CreateSelectedSectionItem
      _selectedSectionItemType = GetType(SelectedSection(Of T))
    Else
      _createSectionItem = createSectionItem
    End If

    If removeSection Is Nothing Then
      _removeSection = AddressOf RemoveSectionItem
    Else
      _removeSection = removeSection
    End If

    _onNewSectionCreated = onNewSectionCreated
  End Sub

  ''' <summary>
  ''' Variant for sections that are children of one parent section: the list is the parent's current
  ''' children and new sections are created under it. Items are built by reflection from
  ''' selectedSectionItemType, or from SelectedSection(Of T) when that is Nothing.
  ''' </summary>
  Friend Sub New(userMadeChanges As Action,
                 requestEditor As Action(Of ProfileSection, EditorClosedDelegate),
                  parentSection As ProfileSection,
                  Optional onNewSectionCreated As Action(Of SelectedSection(Of T)) = Nothing,
                  Optional selectedSectionItemType As Type = Nothing)

    _requestEditor = requestEditor
    _userMadeChanges = userMadeChanges
    ' Every child is cast to T, so a parent holding children of another type makes listing throw
    ' an InvalidCastException.
    _getSections = Function()
                     Dim result = New List(Of T)

                     For Each child In parentSection.Children
                       result.Add(CType(child, T))
                     Next

                     Return result
                   End Function
    ' Needs T to have a public constructor taking a single ProfileSection; without one,
    ' GetConstructor returns Nothing and the Invoke call fails.
    _createSection = Function()
                       Dim createSectionConstructor As Reflection.ConstructorInfo
                       Dim sectionType = GetType(T)

                       createSectionConstructor = sectionType.GetConstructor({GetType(ProfileSection)})

                       Dim sectionObject = CType(createSectionConstructor.Invoke({parentSection}), T)
                       ' The section is added to the parent before its editor opens, so a
                       ' cancelled edit depends on RemoveSectionItem to take it out again.
                       parentSection.AddChild(sectionObject)
                       Return sectionObject
                     End Function
    _removeSection = AddressOf RemoveSectionItem
    _editCommand = New EditSelectedItemCommand(Of T)(Me)
    _createSectionItem = AddressOf CreateSelectedSectionItem

    If selectedSectionItemType Is Nothing Then
      _selectedSectionItemType = GetType(SelectedSection(Of T))
    Else
      _selectedSectionItemType = selectedSectionItemType
    End If

    _onNewSectionCreated = onNewSectionCreated
  End Sub

  ''' <summary>
  ''' The current selection is the section whose Id getSelectedSectionRef gives; gotoSection shows
  ''' the node of the chosen section, and createSection makes a new one for the CreateNew entry.
  ''' </summary>
  Friend Sub New(serviceContainer As Interfaces.Application.IServiceContainer,
                 userMadeChanges As Action,
                 requestEditor As Action(Of ProfileSection, EditorClosedDelegate),
                 getSections As Func(Of IEnumerable(Of T)),
                 createSection As Func(Of CreateNewSection, T),
                 getSelectedSectionRef As Func(Of String),
                 gotoSection As Action(Of ProfileSectionPresenter),
                 removeSection As Action(Of T),
                 createSectionItem As Func(Of T, SelectedSection(Of T)),
                 onNewSectionCreated As Action(Of SelectedSection(Of T)),
                 selectedSectionItemType As Type)
    ' The create function is wrapped so that it always receives the CreateNew entry; a Nothing
    ' create function stays Nothing, which leaves CreateNew out of the list.
    Me.New(userMadeChanges, requestEditor, getSections,
           If(createSection Is Nothing, Nothing, Function() createSection(SelectedSectionItem.CreateNew)),
           removeSection, createSectionItem, onNewSectionCreated)
    _serviceContainer = serviceContainer
    _getSelectedSectionRef = getSelectedSectionRef
    _gotoSection = gotoSection
    ' A given type replaces the default, but only the default item factory reads it, so it has no
    ' effect when an item factory was passed.
    If selectedSectionItemType IsNot Nothing Then _selectedSectionItemType = selectedSectionItemType
  End Sub

  Private _serviceContainer As Interfaces.Application.IServiceContainer
  Private _getSelectedSectionRef As Func(Of String)
  Private _gotoSection As Action(Of ProfileSectionPresenter)

  ''' <summary>
  ''' Rebuilds Items with the section whose Id getSelectedSectionRef gives as the value.
  ''' </summary>
  Friend Sub CreateSections()
    ' When no Id getter was given, Nothing is passed, so the selection is settled by the fallback
    ' in CreateSections.
    CreateSections(If(_getSelectedSectionRef Is Nothing, Nothing, _getSelectedSectionRef()))
  End Sub

  ''' <summary>
  ''' Shows the node of the section in the profile tree, when a goto action was given and the
  ''' node is found.
  ''' </summary>
  Friend Function TryGotoSection(section As ProfileSection) As Boolean
    ' Both the goto action and the service container are needed, since the node is looked up
    ' through the Root of the ProfileEditorModePresenter service.
    If _gotoSection Is Nothing OrElse _serviceContainer Is Nothing Then Return False
    Dim modePresenter = _serviceContainer.GetService(Of ProfileEditorModePresenter)()
    Dim presenter = If(modePresenter Is Nothing OrElse modePresenter.Root Is Nothing, Nothing, modePresenter.Root.FindPresenter(section))
    If presenter Is Nothing Then Return False
    _gotoSection(presenter)
    Return True
  End Function

  Friend ReadOnly Property RequestEditor As Action(Of ProfileSection, EditorClosedDelegate)
    Get
      Return _requestEditor
    End Get
  End Property

  Private ReadOnly Property UserMadeChanges As Action
    Get
      Return _userMadeChanges
    End Get
  End Property

  Private ReadOnly Property GetSections As Func(Of IEnumerable(Of T))
    Get
      Return _getSections
    End Get
  End Property

  Private ReadOnly Property CreateSection As Func(Of T)
    Get
      Return _createSection
    End Get
  End Property

  Private ReadOnly Property RemoveSection As Action(Of T)
    Get
      Return _removeSection
    End Get
  End Property

  Private ReadOnly Property CreateSectionItem As Func(Of T, SelectedSection(Of T))
    Get
      Return _createSectionItem
    End Get
  End Property

  Public ReadOnly Property OnNewSectionCreated As Action(Of SelectedSection(Of T))
    Get
      Return _onNewSectionCreated
    End Get
  End Property

  ''' <summary>
  ''' Nothing while the value is None, CreateNew or not yet set, because only typed section items
  ''' carry a section.
  ''' </summary>
  Public ReadOnly Property SelectedSection As T
    Get
      Dim children As SelectedSection(Of T)

      children = TryCast(_value, SelectedSection(Of T))

      If children Is Nothing Then
        Return Nothing
      Else
        Return children.Section
      End If
    End Get
  End Property

  ''' <summary>
  ''' Returns String.Empty when no section is picked. The edit command's enabled state and the
  ''' editors' commits read this, so choosing None clears a stored reference.
  ''' </summary>
  Public ReadOnly Property SelectedSectionRef As String
    Get
      Dim children As SelectedSection

      children = TryCast(_value, SelectedSection)

      If children Is Nothing Then
        Return String.Empty
      Else
        Return children.Section.Id
      End If
    End Get
  End Property

  Public ReadOnly Property EditCommand As EditSelectedItemCommand(Of T)
    Get
      Return _editCommand
    End Get
  End Property

  Public ReadOnly Property Items As ObservableCollection(Of SelectedSectionItem)
    Get
      Return _items
    End Get
  End Property

  ''' <summary>
  ''' Setting the same item again does nothing; any real change raises "Value" and reports a user
  ''' change.
  ''' </summary>
  Public Property Value As SelectedSectionItem
    Get
      Return _value
    End Get
    Set(ByVal value As SelectedSectionItem)
      If _value IsNot value Then
        If value Is SelectedSectionItem.CreateNew Then
          SelectedSectionPropertyUsageRecorderCallbacks.CreateNewClicked?.Invoke(GetType(T))
          ' The callback runs when the editor closes. It writes _value directly rather than
          ' through this setter, so the result does not re-enter the CreateNew branch, and it
          ' raises "Value" and reports the change itself.
          CreateNewSection(_value, Sub(result)
                                     _value = result
                                     UserMadeChanges.Invoke()
                                     OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
                                   End Sub)
        End If

        ' In the CreateNew branch the stored entry is the CreateNew entry itself; the close
        ' callback above is what assigns the created or earlier item.
        _value = value

        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
        UserMadeChanges.Invoke()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Items already in the list are ignored. Inserting at Count - 1 places the item above the
  ''' current last entry, which is CreateNew when a create function exists. The list must already be
  ''' built, since an empty list gives index -1.
  ''' </summary>
  Public Sub AddSection(section As SelectedSection(Of T))
    If Not _items.Contains(section) Then
      _items.Insert(_items.Count - 1, section)
    End If
  End Sub

  ''' <summary>
  ''' Default remover used when no removeSection delegate is supplied: the section takes itself out
  ''' through its own Remove.
  ''' </summary>
  Private Sub RemoveSectionItem(item As T)
    item.Remove()
  End Sub

  ''' <summary>
  ''' Looks up a constructor of _selectedSectionItemType taking exactly T; the resulting object must
  ''' be a SelectedSection(Of T), or DirectCast throws.
  ''' </summary>
  Private Function CreateSelectedSectionItem(section As T) As SelectedSection(Of T)
    Dim createSectionConstructor As Reflection.ConstructorInfo

    createSectionConstructor = _selectedSectionItemType.GetConstructor({GetType(T)})

    Return DirectCast(createSectionConstructor.Invoke({section}), SelectedSection(Of T))
  End Function

  ''' <summary>
  ''' Rebuilds the list in a fixed order: None, then one item per section in the order getSections
  ''' yields them, then CreateNew when a create function exists. For sections with Ids "A" and "B"
  ''' and a reference of "B", Items becomes None, A, B, CreateNew and Value becomes the B item.
  ''' </summary>
  Friend Sub CreateSections(selectedSectionRef As String)
    Dim newChild As SelectedSection(Of T)

    _items.Clear()
    _items.Add(SelectedSectionItem.None)

    For Each child In GetSections.Invoke()
      newChild = CreateSectionItem.Invoke(child)
      _items.Add(newChild)
      ' The reference is compared on every pass, so if two sections share the Id, the later one
      ' ends up selected.
      If child.Id = selectedSectionRef Then
        _value = newChild
      End If
    Next

    ' None becomes the value only when no value was set yet; an existing value is kept when
    ' nothing matched.
    If _value Is Nothing Then
      _value = SelectedSectionItem.None
    End If

    If _createSection IsNot Nothing Then
      _items.Add(SelectedSectionItem.CreateNew)
    End If

    ' Announces the rebuilt value to bindings without calling UserMadeChanges, so loading a picker
    ' does not count as an edit.
    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
  End Sub

  ''' <summary>
  ''' Creates a section, opens its editor and, once the editor closes, passes the item to select to
  ''' finished: the earlier value on cancel, the new item otherwise.
  ''' </summary>
  Private Sub CreateNewSection(originalValue As SelectedSectionItem, finished As Action(Of SelectedSectionItem))
    Dim newSection As T

    newSection = CreateSection.Invoke()

    ' Requires a RequestEditor delegate; the close callback receives whether the editor was
    ' cancelled.
    RequestEditor.Invoke(newSection,
                             Sub(wasCancelled, result)
                               If wasCancelled Then
                                 ' A cancelled new section is removed, so no unedited section
                                 ' stays in the profile.
                                 RemoveSection.Invoke(newSection)
                                 finished.Invoke(originalValue)
                               Else
                                 Dim newItem As SelectedSection(Of T)

                                 newItem = CreateSectionItem.Invoke(newSection)

                                 ' Inserted above the final CreateNew entry, so that entry stays
                                 ' last.
                                 _items.Insert(_items.Count - 1, newItem)
                                 If _onNewSectionCreated IsNot Nothing Then
                                   _onNewSectionCreated.Invoke(newItem)
                                 End If
                                 ' The shared CreateNew entry is tagged with the type just created
                                 ' before the static logging hook receives it.
                                 SelectedSectionItem.CreateNew.NewSectionType = GetType(T)
                                 Global.SolbeLia.ProfileEditor.SelectedSectionProperty.LogOnNewSectionCreated?.Invoke(SelectedSectionItem.CreateNew)

                                 finished.Invoke(newItem)
                               End If
                             End Sub)
  End Sub

  Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
    RaiseEvent PropertyChanged(Me, e)
  End Sub

  Private _requestEditor As Action(Of ProfileSection, EditorClosedDelegate)
  Private _userMadeChanges As Action
  Private _getSections As Func(Of IEnumerable(Of T))
  Private _createSection As Func(Of T)
  Private _removeSection As Action(Of T)
  Private _createSectionItem As Func(Of T, SelectedSection(Of T))
  Private _onNewSectionCreated As Action(Of SelectedSection(Of T))
  Private _selectedSectionItemType As Type
  Private _editCommand As EditSelectedItemCommand(Of T)
  Private _items As New ObservableCollection(Of SelectedSectionItem)
  Private _value As SelectedSectionItem
End Class

''' <summary>
''' Command that opens the picker's selected section; it is enabled only while a section is picked.
''' </summary>
Public Class EditSelectedItemCommand(Of T As ProfileSection)
  Inherits CommandPresenterBase

  Friend Sub New(parent As SelectedSectionProperty(Of T))
    _parent = parent
    ' Runs inside the SelectedSectionProperty constructor, before any value exists, so
    ' SelectedSectionRef is empty and the command starts disabled.
    UpdateState()
  End Sub

  Private Sub UpdateState()
    If String.IsNullOrEmpty(_parent.SelectedSectionRef) Then
      Me.CanExecute = False
    Else
      Me.CanExecute = True
    End If
  End Sub

  Private WithEvents _parent As SelectedSectionProperty(Of T)

  ''' <summary>
  ''' Only "Value" changes affect whether a section is picked, so other property names are ignored.
  ''' </summary>
  Private Sub _parent_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _parent.PropertyChanged
    If e.PropertyName = "Value" Then
      UpdateState()
    End If
  End Sub

  Protected Overrides Sub DoExecute(parameter As Object)
    Dim section As T

    MyBase.DoExecute(parameter)

    ' CType fails for None or CreateNew, so this depends on the command being disabled unless a
    ' section is picked.
    section = CType(_parent.Value, SelectedSection(Of T)).Section
    SelectedSectionPropertyUsageRecorderCallbacks.EditClicked?.Invoke(section)
    Global.SolbeLia.ProfileEditor.SelectedSectionProperty.LogGotoReferencedSection?.Invoke(section)
    ' Without an editor delegate, the command falls back to showing the section's node in the
    ' tree; whether that worked is not reported.
    If _parent.RequestEditor Is Nothing Then
      _parent.TryGotoSection(section)
      Return
    End If
    ' The close callback is empty, so the picker's items are not rebuilt after the section is
    ' edited.
    _parent.RequestEditor.Invoke(section, Sub(wasCancelled, result)
                                          End Sub)
  End Sub
End Class

' Another version: the editors of copy and export definitions, whose sections the core's model does not have.
#If COPY_AND_EXPORT_DEFINITIONS Then
''' <summary>
''' Editor for a copy-document definition: it holds the edited field values and a picker for the
''' copy activity, and on commit it writes the activity reference and the header.
''' </summary>
Public Class CopyDocumentDefinitionEditorPresenter
  Inherits EditorPresenter(Of CopyDocumentDefinitionSectionPresenter)

  Friend Sub New(section As CopyDocumentDefinitionSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    CreateProperties()
  End Sub

  Public Property Name As String
    Get
      Return _name
    End Get
    Set(value As String)
      ' Each setter reports a user change only when the value really differs; the same pattern
      ' holds for every field below.
      If _name <> value Then
        _name = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public Property Description As String
    Get
      Return _description
    End Get
    Set(value As String)
      If _description <> value Then
        _description = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public Property OpenCopiedDocument As Boolean
    Get
      Return _openCopiedDocument
    End Get
    Set(value As Boolean)
      If _openCopiedDocument <> value Then
        _openCopiedDocument = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public Property DoNotCopySuppressedComponents As Boolean
    Get
      Return _doNotCopySuppressedComponents
    End Get
    Set(value As Boolean)
      If _doNotCopySuppressedComponents <> value Then
        _doNotCopySuppressedComponents = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public Property IncludeReferencedDocuments As Boolean
    Get
      Return _includeReferencedDocuments
    End Get
    Set(value As Boolean)
      If _includeReferencedDocuments <> value Then
        _includeReferencedDocuments = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public Property IncludeReferencingDocuments As Boolean
    Get
      Return _includeReferencingDocuments
    End Get
    Set(value As Boolean)
      If _includeReferencingDocuments <> value Then
        _includeReferencingDocuments = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public Property RecurseReferencingDocuments As Boolean
    Get
      Return _recurseReferencingDocuments
    End Get
    Set(value As Boolean)
      If _recurseReferencingDocuments <> value Then
        _recurseReferencingDocuments = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public Property SearchForDrawings As Boolean
    Get
      Return _searchForDrawings
    End Get
    Set(value As Boolean)
      If _searchForDrawings <> value Then
        _searchForDrawings = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public Property SearchForDrawingsInSubFolders As Boolean
    Get
      Return _searchForDrawingsInSubFolders
    End Get
    Set(value As Boolean)
      If _searchForDrawingsInSubFolders <> value Then
        _searchForDrawingsInSubFolders = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Public ReadOnly Property Activity As SelectedSectionProperty(Of ActivitySection)
    Get
      Return _activity
    End Get
  End Property

  Private Sub CreateProperties()
    ' Built with the parent-section constructor over the profile's copy activities, so picking
    ' CreateNew adds a new activity under that parent.
    _activity = New SelectedSectionProperty(Of ActivitySection)(AddressOf UserMadeChanges,
                                                                AddressOf ProfileEditorModePresenter.RequestEditorForNewSection,
                                                                SectionPresenter.Root.Profile.Root.Activities.Copy)
    ' Preselects the activity whose Id the section stores.
    _activity.CreateSections(SectionPresenter.Section.ActivityRef)
    ' The picker is a new object each time, so bindings must be told that the Activity property
    ' changed.
    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Activity"))
  End Sub

  ''' <summary>
  ''' Discards unsaved picks by building a fresh picker from the stored ActivityRef.
  ''' </summary>
  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    With SectionPresenter.Section
      CreateProperties()
    End With
  End Sub

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    Dim cultureInfo = Globalization.CultureInfo.InvariantCulture

    ' String.Empty is written when None is picked.
    SectionPresenter.Section.ActivityRef = _activity.SelectedSectionRef
    ' The header shown for the section takes the edited name.
    SectionPresenter.Header = _name
  End Sub

  Private _name As String
  Private _description As String
  Private _openCopiedDocument As Boolean
  Private _doNotCopySuppressedComponents As Boolean
  Private _includeReferencedDocuments As Boolean
  Private _includeReferencingDocuments As Boolean
  Private _recurseReferencingDocuments As Boolean
  Private _searchForDrawings As Boolean
  Private _searchForDrawingsInSubFolders As Boolean
  Private _activity As SelectedSectionProperty(Of ActivitySection)
End Class

''' <summary>
''' Editor for the file and directory naming of a copy definition. It has four pickers, two over the
''' profile's file-name definitions and two over its directory-name definitions, plus a command to
''' edit a listed file-name definition.
''' </summary>
Public Class CopyDocumentDefinitionFileNamesEditorPresenter
  Inherits EditorPresenter(Of CopyDocumentDefinitionFileNamesSectionPresenter)

  Friend Sub New(section As CopyDocumentDefinitionFileNamesSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    ' The pickers are not built here but in RevertChanges, so until that runs the four picker
    ' properties return Nothing.
    _editCommand = New EditFileNameDefinitionCommand(Me)
  End Sub

  Public ReadOnly Property EditDefinitionCommand As ICommandPresenter
    Get
      Return _editCommand
    End Get
  End Property

  Public ReadOnly Property PartAndAssemblyFileName As SelectedSectionProperty(Of FileNameDefinitionSection)
    Get
      Return _partAndAssemblyFileName
    End Get
  End Property

  Public ReadOnly Property DrawingFileName As SelectedSectionProperty(Of FileNameDefinitionSection)
    Get
      Return _drawingFileName
    End Get
  End Property

  Public ReadOnly Property PartAndAssemblyDirectoryName As SelectedSectionProperty(Of DirectoryNameDefinitionSection)
    Get
      Return _partAndAssemblyDirectoryName
    End Get
  End Property

  Public ReadOnly Property DrawingDirectoryName As SelectedSectionProperty(Of DirectoryNameDefinitionSection)
    Get
      Return _drawingDirectoryName
    End Get
  End Property

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    CreateFileNameProperties()
    CreateDirectoryNameProperties()
  End Sub

  ''' <summary>
  ''' Both file-name pickers list children of the same FileNames section; a definition created
  ''' through one appears in the other only after that one is rebuilt.
  ''' </summary>
  Private Sub CreateFileNameProperties()
    Dim section = SectionPresenter.Section
    Dim cultureInfo = Globalization.CultureInfo.InvariantCulture

    _partAndAssemblyFileName = New SelectedSectionProperty(Of FileNameDefinitionSection)(AddressOf UserMadeChanges, AddressOf ProfileEditorModePresenter.RequestEditorForNewSection, SectionPresenter.Root.Profile.Root.FileNames)
    _drawingFileName = New SelectedSectionProperty(Of FileNameDefinitionSection)(AddressOf UserMadeChanges, AddressOf ProfileEditorModePresenter.RequestEditorForNewSection, SectionPresenter.Root.Profile.Root.FileNames)
    ' An empty reference is passed rather than one read from the section, so no stored pick is
    ' loaded here.
    _partAndAssemblyFileName.CreateSections(String.Empty)
    _drawingFileName.CreateSections(String.Empty)
    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("PartAndAssemblyFileName"))
    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("DrawingFileName"))
  End Sub

  Private Sub CreateDirectoryNameProperties()
    Dim section = SectionPresenter.Section
    Dim cultureInfo = Globalization.CultureInfo.InvariantCulture

    _partAndAssemblyDirectoryName = New SelectedSectionProperty(Of DirectoryNameDefinitionSection)(AddressOf UserMadeChanges, AddressOf ProfileEditorModePresenter.RequestEditorForNewSection, SectionPresenter.Root.Profile.Root.DirectoryNames)
    _drawingDirectoryName = New SelectedSectionProperty(Of DirectoryNameDefinitionSection)(AddressOf UserMadeChanges, AddressOf ProfileEditorModePresenter.RequestEditorForNewSection, SectionPresenter.Root.Profile.Root.DirectoryNames)
    _partAndAssemblyDirectoryName.CreateSections(String.Empty)
    _drawingDirectoryName.CreateSections(String.Empty)
    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("PartAndAssemblyDirectoryName"))
    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("DrawingDirectoryName"))
  End Sub

  Private _editCommand As EditFileNameDefinitionCommand
  Private _partAndAssemblyFileName As SelectedSectionProperty(Of FileNameDefinitionSection)
  Private _drawingFileName As SelectedSectionProperty(Of FileNameDefinitionSection)
  Private _partAndAssemblyDirectoryName As SelectedSectionProperty(Of DirectoryNameDefinitionSection)
  Private _drawingDirectoryName As SelectedSectionProperty(Of DirectoryNameDefinitionSection)
End Class

''' <summary>
''' Command that opens the editor of a file-name definition passed as the command parameter.
''' </summary>
Public Class EditFileNameDefinitionCommand
  Inherits CommandPresenterBase

  Friend Sub New(editor As CopyDocumentDefinitionFileNamesEditorPresenter)
    MyBase.New()
    _editor = editor
    ' Always enabled; an unsuitable parameter is handled in DoExecute instead.
    Me.CanExecute = True
  End Sub

  Protected Overrides Sub DoExecute(parameter As Object)
    Dim definition As SelectedFileNameDefinition

    MyBase.DoExecute(parameter)

    ' Anything other than a SelectedFileNameDefinition, including Nothing, makes the command do
    ' nothing.
    definition = TryCast(parameter, SelectedFileNameDefinition)
    If definition Is Nothing Then Exit Sub

    ' After a save, the item refreshes so its header follows the edited section; a cancel leaves
    ' it unchanged. The final False argument is passed through to RequestEditorForNewSection.
    _editor.ProfileEditorModePresenter.RequestEditorForNewSection(definition.Section,
                                                                  Sub(wasCancelled, result)
                                                                    If Not wasCancelled Then
                                                                      definition.Refresh()
                                                                    End If
                                                                  End Sub, False)
  End Sub

  Private _editor As CopyDocumentDefinitionFileNamesEditorPresenter
End Class

''' <summary>
''' Details presenter attached to a copy-definition editor; it adds nothing beyond its base, which
''' takes the parent editor.
''' </summary>
Public Class CopyDocumentDefinitionFileNamingRulesPresenter
  Inherits EditorDetailsPresenter(Of CopyDocumentDefinitionEditorPresenter)

  Friend Sub New(parent As CopyDocumentDefinitionEditorPresenter)
    MyBase.New(parent)
  End Sub
End Class

''' <summary>
''' Editor for the copy-definitions container; it gives the base no close callback.
''' </summary>
Public Class CopyDocumentDefinitionsEditorPresenter
  Inherits EditorPresenter(Of CopyDocumentDefinitionsSectionPresenter)

  Friend Sub New(section As CopyDocumentDefinitionsSectionPresenter)
    MyBase.New(section, Nothing)
  End Sub
End Class

''' <summary>
''' Editor for an export definition whose only edited value is its activity, picked among the
''' profile's export activities. It follows the same load, revert and commit cycle as the copy
''' editor's activity picker.
''' </summary>
Public Class ExportDefinitionEditorPresenter
  Inherits EditorPresenter(Of ExportDefinitionSectionPresenter)

  Friend Sub New(section As ExportDefinitionSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    CreateProperties()
  End Sub

  Public ReadOnly Property Activity As SelectedSectionProperty(Of ActivitySection)
    Get
      Return _activity
    End Get
  End Property

  Private Sub CreateProperties()
    _activity = New SelectedSectionProperty(Of ActivitySection)(AddressOf UserMadeChanges,
                                                                AddressOf ProfileEditorModePresenter.RequestEditorForNewSection,
                                                                SectionPresenter.Root.Profile.Root.Activities.Export)
    _activity.CreateSections(SectionPresenter.Section.ActivityRef)
    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Activity"))
  End Sub

  ''' <summary>
  ''' Writes the picked Id back, or String.Empty when None is picked.
  ''' </summary>
  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    SectionPresenter.Section.ActivityRef = _activity.SelectedSectionRef
  End Sub

  ''' <summary>
  ''' Rebuilding the picker from the stored ActivityRef drops any unsaved pick.
  ''' </summary>
  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    CreateProperties()
  End Sub

  Private _activity As SelectedSectionProperty(Of ActivitySection)
End Class
#End If
