' Edits a copy profile section. Generic property editors cover most settings, while four component
' flags and the set of library component classifications are held in this presenter instead.
' RevertChanges loads these from the section and rebuilds one checkable row for each document
' classification under the parent copy mode. CommitChanges writes the flags back and joins the
' checked ids into a semicolon-separated string. Setters, including the rows' IsChecked, report
' edits through UserMadeChanges, while the revert path writes backing fields directly. The default
' target directory editor is shown or hidden to match the target directory selector, both on
' revert and whenever that selector changes.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text
Imports System.Windows.Controls

Public Class CopyProfileEditorPresenter
  Inherits GenericEditorPresenter(Of CopyProfileSectionPresenter)

  Friend Sub New(section As CopyProfileSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    ' The topic lookup is passed as a lambda, so it runs when the command evaluates it rather than
    ' at construction.
    _libraryComponentsHelpCommand = New ShowHelpTopicCommand(ServiceContainer,
                                                             Function() section.Section.GetHelpTopic("LibraryComponents"))
  End Sub

  ''' <summary>
  ''' Hides the generic editors for the component settings that this presenter loads, stores and
  ''' exposes through its own properties and the LibraryComponents collection; every other property
  ''' falls through to the base rule.
  ''' </summary>
  Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
    Select Case editor.Property.PropertyInfo.Name
      Case NameOf(BatchProcessModeSection.CopyLibraryComponents),
           NameOf(BatchProcessModeSection.LibraryComponentClassifications),
           NameOf(BatchProcessModeSection.EnableCheckingLibraryComponents),
           NameOf(CopyModeSection.DoNotCheckComponentsByDefault),
           NameOf(BatchProcessModeSection.CopyVirtualComponents)
        Return False
      Case NameOf(BatchModeProfileSection.DefaultTargetDirectoryName)
        ' The editor is always made. Its visibility follows the selector, through RevertChanges
        ' and OnProfileEditorPropertyChanged.
        Return MyBase.IncludeEditor(editor)
      Case Else
        Return MyBase.IncludeEditor(editor)
    End Select
  End Function

  Private ReadOnly _libraryComponentsHelpCommand As ShowHelpTopicCommand
  Public ReadOnly Property LibraryComponentsHelpCommand As ShowHelpTopicCommand
    Get
      Return _libraryComponentsHelpCommand
    End Get
  End Property

  ''' <summary>
  ''' Backing fields are assigned directly in RevertChanges and through the setters only while
  ''' editing, so loading values never counts as a user change.
  ''' </summary>
  Private _enableCheckingLibraryComponents As Boolean

  ''' <summary>
  ''' When the profile is run, should be it stop if one of the components is out of date?
  ''' </summary>
  Public Property EnableCheckingLibraryComponents As Boolean
    Get
      Return _enableCheckingLibraryComponents
    End Get
    Set(ByVal value As Boolean)
      ' Comparing first means that assigning the same value again does not call UserMadeChanges;
      ' the other flags below follow the same pattern.
      If _enableCheckingLibraryComponents <> value Then
        _enableCheckingLibraryComponents = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Private _doNotCheckComponentsByDefault As Boolean

  ''' <summary>
  ''' By default, the values checked when the user is prompted by the library
  ''' checker are true -- when the user opens the profile, he is prompted for each component
  ''' if he wants to link to a newer revision if available.
  ''' </summary>
  Public Property DoNotCheckComponentsByDefault As Boolean
    Get
      Return _doNotCheckComponentsByDefault
    End Get
    Set(ByVal value As Boolean)
      If _doNotCheckComponentsByDefault <> value Then
        _doNotCheckComponentsByDefault = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Private _copyVirtualComponents As Boolean

  ''' <summary>
  ''' Should the virtual components be copied? The answer is generally yest, unless
  ''' it is desired to not have them as virtual toolbox folders.
  ''' </summary>
  Public Property CopyVirtualComponents As Boolean
    Get
      Return _copyVirtualComponents
    End Get
    Set(ByVal value As Boolean)
      If _copyVirtualComponents <> value Then
        _copyVirtualComponents = value
        UserMadeChanges()
      End If
    End Set
  End Property

  Private _copyLibraryComponents As Boolean
  Public Property CopyLibraryComponents As Boolean
    Get
      Return _copyLibraryComponents
    End Get
    Set(ByVal value As Boolean)
      If _copyLibraryComponents <> value Then
        _copyLibraryComponents = value
        UserMadeChanges()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Rebuilt on every revert and read back on commit; it is exposed only as IEnumerable, while the
  ''' ObservableCollection underneath still raises change notifications on Clear and Add.
  ''' </summary>
  Private ReadOnly _libraryComponents As New ObservableCollection(Of LibraryComponentClassificationPresenter)

  Public ReadOnly Property LibraryComponents As IEnumerable(Of LibraryComponentClassificationPresenter)
    Get
      Return _libraryComponents
    End Get
  End Property

  Protected Overrides Sub RevertChanges()
    ' The base revert runs first, and the selector value read below is taken from its editor after
    ' that step.
    MyBase.RevertChanges()

    ' Written to the fields, not the properties, so reverting does not call UserMadeChanges.
    _enableCheckingLibraryComponents = SectionPresenter.Section.EnableCheckingLibraryComponents
    _copyLibraryComponents = SectionPresenter.Section.CopyLibraryComponents
    _copyVirtualComponents = SectionPresenter.Section.CopyVirtualComponents
    _doNotCheckComponentsByDefault = SectionPresenter.Section.DoNotCheckComponentsByDefault

    ' The directory name editor is visible exactly when the selector editor's value is True.
    Me(NameOf(BatchModeProfileSection.DefaultTargetDirectoryName)).IsVisible = Me.TypedEditor(Of Boolean)(NameOf(BatchModeProfileSection.ShowTargetDirectorySelector)). _
                                                TypedValue
    ' Rows are rebuilt from scratch, so rows from an earlier revert are dropped along with their
    ' checks.
    _libraryComponents.Clear()

    Dim copyMode As CopyModeSection = SectionPresenter.Section.FindParent(Of CopyModeSection)()

    ' Without an enclosing copy mode, or with no classifications, the list stays empty, and a
    ' later commit saves an empty id string.
    If copyMode IsNot Nothing AndAlso copyMode.Classifications IsNot Nothing Then
      Dim libraryComponentIds As String = SectionPresenter.Section.LibraryComponentClassifications
      ' Nothing is treated as empty. For example, "A;B" splits to A and B, and an empty string
      ' splits to a single empty entry. Matching below is an exact, case-sensitive string
      ' comparison.
      If libraryComponentIds Is Nothing Then libraryComponentIds = String.Empty
      Dim ids As List(Of String) = libraryComponentIds.Split(";"c).ToList()

      For Each section As ClassificationSectionBase In copyMode.GetClassifications().FindChildren(Of ClassificationSectionBase)()
        ' Only classifications that are, or sit under, a document classification become rows; the
        ' others are skipped.
        If section.FindParentOrSelf(Of DocumentClassificationSection)() IsNot Nothing Then
          Dim isChecked As Boolean = False
          If ids.Contains(section.Id) Then isChecked = True

          Dim libraryComponent As New LibraryComponentClassificationPresenter(Me, section, isChecked)
          _libraryComponents.Add(libraryComponent)
        End If
      Next
    End If
  End Sub

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    Dim ids As New StringBuilder()
    ' Ids are joined in row order with ';' between them. Rows A checked, B unchecked and C checked
    ' give "A;C", and no checked row gives an empty string. Ids that have no row in the list are
    ' not carried over.
    For Each classificationPresenter In _libraryComponents
      If classificationPresenter.IsChecked Then
        'Delimter
        If ids.Length > 0 Then
          ids.Append(";")
        End If
        ids.Append(classificationPresenter.Classification.Id)
      End If
    Next
    SectionPresenter.Section.LibraryComponentClassifications = ids.ToString()
    SectionPresenter.Section.CopyLibraryComponents = _copyLibraryComponents
    SectionPresenter.Section.CopyVirtualComponents = _copyVirtualComponents
    SectionPresenter.Section.EnableCheckingLibraryComponents = _enableCheckingLibraryComponents
    SectionPresenter.Section.DoNotCheckComponentsByDefault = _doNotCheckComponentsByDefault
  End Sub

  ''' <summary>
  ''' Keeps the directory name editor's visibility in step with the selector while editing; every
  ''' property change is still passed on to the base.
  ''' </summary>
  Friend Overrides Sub OnProfileEditorPropertyChanged(p As ProfileSectionProperty)
    Select Case p.PropertyInfo.Name
      Case NameOf(BatchModeProfileSection.ShowTargetDirectorySelector)
        Me(NameOf(BatchModeProfileSection.DefaultTargetDirectoryName)).IsVisible = Me.TypedEditor(Of Boolean)(NameOf(BatchModeProfileSection.ShowTargetDirectorySelector)).TypedValue
      Case Else
    End Select
    MyBase.OnProfileEditorPropertyChanged(p)
  End Sub
End Class

''' <summary>
''' One checkable row per classification; it reports check changes to the owning copy profile
''' editor.
''' </summary>
Public Class LibraryComponentClassificationPresenter
  Inherits PresenterBase

  Private ReadOnly _parent As CopyProfileEditorPresenter
  Private ReadOnly _classification As ClassificationSectionBase

  Friend Sub New(parent As CopyProfileEditorPresenter, classification As ClassificationSectionBase, isChecked As Boolean)
    ' Shares the parent's service container.
    MyBase.New(parent.ServiceContainer)
    _classification = classification
    _parent = parent
    ' Assigned to the field, so the initial state does not mark the parent as changed.
    _isChecked = isChecked
  End Sub

  Public ReadOnly Property Parent As CopyProfileEditorPresenter
    Get
      Return _parent
    End Get
  End Property

  Public ReadOnly Property Classification As ClassificationSectionBase
    Get
      Return _classification
    End Get
  End Property

  Private _isChecked As Boolean

  Public Property IsChecked As Boolean
    Get
      Return _isChecked
    End Get
    Set(ByVal value As Boolean)
      ' Only a real change calls the parent's UserMadeChanges.
      If _isChecked <> value Then
        _isChecked = value
        _parent.UserMadeChanges()
      End If
    End Set
  End Property
End Class
