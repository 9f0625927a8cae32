Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

''' <summary>
''' The presenter of the profile editor mode: the profile tree in tabs, the selected section and
''' the editors opened on it.
''' </summary>
Public Class ProfileEditorModePresenter
    Inherits PresenterBase

    Private ReadOnly _mode As ProfileEditorMode
    Private _tabs As List(Of ProfileEditorTab)
    Private _root As RootSectionPresenter
    Private _selectedTab As Integer
    Private _selectedProfileSection As ProfileSectionPresenter
    Private _topLevelEditor As EditorPresenter
    ''' <summary>
    ''' Editors opened for a result, each over the one shown before it.
    ''' </summary>
    Private ReadOnly _editors As New Stack(Of EditorPresenter)

    Friend Sub New(mode As ProfileEditorMode)
        MyBase.New(mode.Application)
        _mode = mode
    End Sub

    Public ReadOnly Property Mode As ProfileEditorMode
        Get
            Return _mode
        End Get
    End Property

    Public ReadOnly Property Tabs As IEnumerable(Of ProfileEditorTab)
        Get
            Return _tabs
        End Get
    End Property

    Public Property SelectedTab As Integer
        Get
            Return _selectedTab
        End Get
        Set(value As Integer)
            If _selectedTab <> value Then
                _selectedTab = value
                If _tabs IsNot Nothing AndAlso value >= 0 AndAlso value < _tabs.Count Then SetRoot(_tabs(value).CreateTabPresenter())
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedTab)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The root of the tree shown in the selected tab.
    ''' </summary>
    Public ReadOnly Property Root As RootSectionPresenter
        Get
            Return _root
        End Get
    End Property

    Public ReadOnly Property ProfileSections As IEnumerable(Of ProfileSectionPresenter)
        Get
            If _root Is Nothing Then Return Enumerable.Empty(Of ProfileSectionPresenter)()
            Return _root.Children
        End Get
    End Property

    Public ReadOnly Property SelectedProfileSection As ProfileSectionPresenter
        Get
            Return _selectedProfileSection
        End Get
    End Property

    ''' <summary>
    ''' The editor shown: the last one opened for a result, or the editor of the selected section.
    ''' </summary>
    Public ReadOnly Property TopLevelEditor As EditorPresenter
        Get
            Return _topLevelEditor
        End Get
    End Property

    ''' <summary>
    ''' Builds the tab and the tree of the mode's profile.
    ''' </summary>
    Friend Sub LoadProfile()
        CloseEditors()
        Dim profile = _mode.Profile
        _tabs = New List(Of ProfileEditorTab) From {
            New ProfileEditorTab("Profile", "Profile", profile.FileName, New ProfileEditorTabFactory(Me, profile.Root.Children.ToList()))}
        _selectedTab = 0
        SetRoot(_tabs(0).CreateTabPresenter())
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Tabs)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedTab)))
        TrySetSelectedProfileSection(_root)
    End Sub

    Private Sub SetRoot(root As RootSectionPresenter)
        If _root IsNot Nothing Then _root.Dispose()
        _root = root
        _root.IsExpanded = True
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Root)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ProfileSections)))
    End Sub

    ''' <summary>
    ''' Selects the section and shows its editor. An editor opened for a result that still has
    ''' changes keeps the selection where it is, and False is returned.
    ''' </summary>
    Public Function TrySetSelectedProfileSection(section As ProfileSectionPresenter) As Boolean
        If _topLevelEditor IsNot Nothing AndAlso _topLevelEditor.IsCreatedForResult AndAlso _topLevelEditor.HasChanges Then Return False
        If section Is _selectedProfileSection AndAlso _topLevelEditor IsNot Nothing Then Return True
        CloseEditors()
        _selectedProfileSection = section
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedProfileSection)))
        If section IsNot Nothing Then
            SelectedSectionPropertyUsageRecorderCallbacks.SectionSelected?.Invoke(section.Section)
            ShowEditor(section.CreateEditor(Nothing, False))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Selects the section's node, expanding the nodes above it.
    ''' </summary>
    Public Sub GotoSelectedProfileSection(section As ProfileSection)
        If _root Is Nothing Then Return
        Dim presenter = _root.FindPresenter(section)
        If presenter Is Nothing Then Return
        Dim parent = presenter.Parent
        While parent IsNot Nothing
            parent.IsExpanded = True
            parent = parent.Parent
        End While
        TrySetSelectedProfileSection(presenter)
    End Sub

    Public Sub GotoSelectedProfileSection(presenter As ProfileSectionPresenter)
        If presenter IsNot Nothing Then GotoSelectedProfileSection(presenter.Section)
    End Sub

    ''' <summary>
    ''' Opens an editor for a section that is not in the tree yet; editorClosed gets the result when
    ''' the editor is closed or cancelled.
    ''' </summary>
    Friend Sub RequestEditorForNewSection(section As ProfileSection, editorClosed As EditorClosedDelegate)
        RequestEditorForNewSection(section, editorClosed, False)
    End Sub

    Friend Sub RequestEditorForNewSection(section As ProfileSection, editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean)
        Dim presenter = SectionPresenterFactory.Instance.Create(Me, section)
        Dim editor = presenter.CreateEditor(editorClosed, hideAdvancedSettings)
        If editor Is Nothing Then Return
        If _topLevelEditor IsNot Nothing Then _editors.Push(_topLevelEditor)
        ShowEditor(editor)
    End Sub

    ''' <summary>
    ''' Selects a section that is in the tree and shows its editor.
    ''' </summary>
    Friend Sub RequestEditorForExistingSection(section As ProfileSection, hideAdvancedSettings As Boolean)
        Rebuild(CancellationToken.None, False)
        GotoSelectedProfileSection(section)
    End Sub

    Private Sub ShowEditor(editor As EditorPresenter)
        _topLevelEditor = editor
        If editor IsNot Nothing Then editor.Activated()
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TopLevelEditor)))
    End Sub

    Private Sub CloseEditors()
        While _editors.Count > 0
            _editors.Pop().Dispose()
        End While
        If _topLevelEditor IsNot Nothing Then
            _topLevelEditor.Closed()
            _topLevelEditor.Dispose()
            _topLevelEditor = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shows the editor again if it is one of the open editors.
    ''' </summary>
    Friend Sub TryActivateEditor(editor As EditorPresenter)
        If editor Is _topLevelEditor OrElse Not _editors.Contains(editor) Then Return
        _editors.Push(_topLevelEditor)
        ShowEditor(editor)
    End Sub

    ''' <summary>
    ''' After an editor opened for a result is closed, the editor under it is shown again.
    ''' </summary>
    Friend Sub EditorClosed()
        ReturnFromEditor()
        RebuildAndEnqueueValidation()
    End Sub

    Friend Sub EditorCancelled()
        ReturnFromEditor()
    End Sub

    Private Sub ReturnFromEditor()
        If _editors.Count = 0 Then Return
        Dim closed = _topLevelEditor
        _topLevelEditor = _editors.Pop()
        If closed IsNot Nothing Then
            closed.Closed()
            closed.Dispose()
        End If
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TopLevelEditor)))
    End Sub

    ''' <summary>
    ''' Removes the section and its node; with askConfirmation the user is asked first.
    ''' </summary>
    Public Sub DeleteSection(section As ProfileSectionPresenter, askConfirmation As Boolean)
        If section Is Nothing OrElse section.Section.IsBuiltinSection Then Return
        If askConfirmation AndAlso
           MessageBox.Show($"Delete {section.Header}?", My.Application.Info.ProductName, MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
            Return
        End If
        Dim parent = section.Parent
        If section Is _selectedProfileSection Then
            CloseEditors()
            _selectedProfileSection = Nothing
        End If
        section.Remove()
        _mode.Profile.MarkAsDirty()
        If parent IsNot Nothing Then TrySetSelectedProfileSection(parent)
        RebuildAndEnqueueValidation()
    End Sub

    ''' <summary>
    ''' Rebuilds the profile's features and brings the tree up to date; with validate the nodes are
    ''' validated as well.
    ''' </summary>
    Friend Sub Rebuild(token As CancellationToken, validate As Boolean)
        Dim profile = _mode.Profile
        If profile Is Nothing Then Return
        profile.Root.Rebuild()
        token.ThrowIfCancellationRequested()
        If _root Is Nothing Then Return
        _root.UpdateContextMenus()
        If validate AndAlso Not _mode.IsValidationSuppressed Then ValidateAll(_root, token)
    End Sub

    Private Shared Sub ValidateAll(presenter As ProfileSectionPresenter, token As CancellationToken)
        token.ThrowIfCancellationRequested()
        presenter.Validate()
        For Each child In presenter.Children.ToArray()
            ValidateAll(child, token)
        Next
    End Sub

    ''' <summary>
    ''' Queues a rebuild with validation on the application's task queue, replacing one queued
    ''' before.
    ''' </summary>
    Friend Sub RebuildAndEnqueueValidation()
        If _mode.IsValidationSuppressed Then Return
        _mode.Application.CancelAndEnqueueTask(Sub(token) Rebuild(token, True), "Rebuild and validate")
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        CloseEditors()
        If _root IsNot Nothing Then _root.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class

''' <summary>
''' One tab of the profile tree: its name (the icon is the name with "Tab" added), header and tool
''' tip, and the sections it shows.
''' </summary>
Public Class ProfileEditorTab

    Private ReadOnly _factory As ProfileEditorTabFactory

    Friend Sub New(name As String, header As String, toolTip As String, factory As ProfileEditorTabFactory)
        Me.Name = name
        Me.Header = header
        Me.ToolTip = toolTip
        _factory = factory
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Header As String
    Public ReadOnly Property ToolTip As String

    Friend Function CreateTabPresenter() As RootSectionPresenter
        Return _factory.CreateTabPresenter()
    End Function

End Class
