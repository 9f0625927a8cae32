Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

''' <summary>
''' One node of the profile tree: it shows a profile section, builds its editor and its context
''' menu, validates the section and takes part in drag and drop.
''' </summary>
Public MustInherit Class ProfileSectionPresenter
    Inherits PresenterBase
    Implements IDragDropItem

    Private ReadOnly _section As ProfileSection
    Private _profileEditorModePresenter As ProfileEditorModePresenter
    Private _parent As ProfileSectionPresenter
    Private _children As ObservableCollection(Of ProfileSectionPresenter)
    Private _header As String
    Private _iconResourceKey As Type
    Private _isExpanded As Boolean
    Private _visibility As ProfileSectionVisibility
    Private _validationResult As ValidationResultPresenter

    Protected Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As ProfileSection)
        MyBase.New(serviceContainer)
        _section = section
        If section IsNot Nothing Then
            _iconResourceKey = section.GetType()
            _header = section.DisplayName
            _visibility = GetInitialVisibility(section)
        End If
    End Sub

    Protected Sub New(modePresenter As ProfileEditorModePresenter, section As ProfileSection)
        Me.New(modePresenter.ServiceContainer, section)
        _profileEditorModePresenter = modePresenter
    End Sub

    Protected Sub New(parent As ProfileSectionPresenter, section As ProfileSection)
        Me.New(parent.ServiceContainer, section)
        _parent = parent
        _profileEditorModePresenter = parent.ProfileEditorModePresenter
    End Sub

    Public ReadOnly Property Section As ProfileSection
        Get
            Return _section
        End Get
    End Property

    ''' <summary>
    ''' A presenter made with a service container finds the mode presenter through the active mode.
    ''' </summary>
    Friend ReadOnly Property ProfileEditorModePresenter As ProfileEditorModePresenter
        Get
            If _profileEditorModePresenter Is Nothing AndAlso ServiceContainer IsNot Nothing Then
                _profileEditorModePresenter = ServiceContainer.GetService(Of ProfileEditorModePresenter)()
            End If
            Return _profileEditorModePresenter
        End Get
    End Property

    Public ReadOnly Property Parent As ProfileSectionPresenter
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' The presenter of the profile's root: the top of this tree, or the mode presenter's root.
    ''' </summary>
    Public ReadOnly Property RootSectionPresenter As RootSectionPresenter
        Get
            Dim top As ProfileSectionPresenter = Me
            While top._parent IsNot Nothing
                top = top._parent
            End While
            Dim root = TryCast(top, RootSectionPresenter)
            If root Is Nothing AndAlso ProfileEditorModePresenter IsNot Nothing Then root = ProfileEditorModePresenter.Root
            Return root
        End Get
    End Property

    Public ReadOnly Property Root As RootSectionPresenter
        Get
            Return RootSectionPresenter
        End Get
    End Property

    ''' <summary>
    ''' The presenters of the visible child sections, made when first read.
    ''' </summary>
    Public ReadOnly Property Children As ObservableCollection(Of ProfileSectionPresenter)
        Get
            If _children Is Nothing Then
                _children = New ObservableCollection(Of ProfileSectionPresenter)
                If _section IsNot Nothing Then
                    For Each child In VisibleChildSections
                        Dim presenter = SectionPresenterFactory.Instance.Create(Me, child)
                        If presenter Is Nothing Then Continue For
                        presenter._parent = Me
                        _children.Add(presenter)
                    Next
                End If
            End If
            Return _children
        End Get
    End Property

    Friend Overridable ReadOnly Property VisibleChildSections As IEnumerable(Of ProfileSection)
        Get
            Return _section.VisibleChildren
        End Get
    End Property

    ''' <summary>
    ''' Once the children were read, adds the presenters of child sections made since, in their place.
    ''' </summary>
    Friend Sub AddMissingChildren()
        If _children Is Nothing Then Return
        Dim sections = VisibleChildSections.ToList()
        For Each child In sections.Where(Function(s) Not _children.Any(Function(p) p.Section Is s))
            Dim presenter = SectionPresenterFactory.Instance.Create(Me, child)
            If presenter Is Nothing Then Continue For
            presenter._parent = Me
            _children.Insert(Math.Min(sections.IndexOf(child), _children.Count), presenter)
        Next
    End Sub

    ''' <summary>
    ''' Adds the presenter of a section that is already a child of this section.
    ''' </summary>
    Public Sub AddChild(child As ProfileSectionPresenter)
        child._parent = Me
        Children.Add(child)
    End Sub

    ''' <summary>
    ''' Moves the section under the section of the other node, and this node under that node.
    ''' </summary>
    Public Sub MoveTo(newParent As ProfileSectionPresenter)
        ' The new parent's nodes are read before the move, or they would hold the moved section twice.
        Dim unused = newParent.Children
        _section.MoveTo(newParent.Section)
        If _parent IsNot Nothing Then _parent.Children.Remove(Me)
        newParent.AddChild(Me)
    End Sub

    ''' <summary>
    ''' Moves the section after the section of the other node, and this node after that node.
    ''' </summary>
    Public Sub MoveAfter(other As ProfileSectionPresenter)
        _section.MoveAfter(other.Section)
        If _parent IsNot Nothing Then _parent.Children.Remove(Me)
        _parent = other._parent
        _parent.Children.Insert(_parent.Children.IndexOf(other) + 1, Me)
    End Sub

    ''' <summary>
    ''' Removes the section from the profile and this node from the tree.
    ''' </summary>
    Public Sub Remove()
        If _section IsNot Nothing AndAlso _section.Parent IsNot Nothing Then _section.Remove()
        If _parent IsNot Nothing Then _parent.Children.Remove(Me)
        Dispose()
    End Sub

    Public Overridable Property Header As String
        Get
            Return _header
        End Get
        Set(value As String)
            If _header <> value Then
                _header = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Header)))
            End If
        End Set
    End Property

    Public Property IconResourceKey As Type
        Get
            Return _iconResourceKey
        End Get
        Set(value As Type)
            If _iconResourceKey IsNot value Then
                _iconResourceKey = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IconResourceKey)))
            End If
        End Set
    End Property

    Public Property IsExpanded As Boolean
        Get
            Return _isExpanded
        End Get
        Set(value As Boolean)
            If _isExpanded <> value Then
                _isExpanded = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsExpanded)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' True for the section the editor works on at present (the feature that is the target).
    ''' </summary>
    Public Overridable ReadOnly Property IsCurrentTarget As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True while the section is suppressed.
    ''' </summary>
    Public ReadOnly Property IsSuppressed As Boolean
        Get
            Return Visibility = ProfileSectionVisibility.Suppressed
        End Get
    End Property

    Public Property Visibility As ProfileSectionVisibility
        Get
            Return _visibility
        End Get
        Protected Set(value As ProfileSectionVisibility)
            If _visibility <> value Then
                _visibility = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Visibility)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The text keys of the section's menu items start with this path.
    ''' </summary>
    Protected Friend Overridable ReadOnly Property LocalizationPath As String
        Get
            Return $"Modes.ProfileEditorMode.ProfileSections.ByType.{_section.GetType().Name}"
        End Get
    End Property

    Protected Friend Overridable ReadOnly Property LocalizationPathForContextMenu As String
        Get
            Return LocalizationPath
        End Get
    End Property

    ''' <summary>
    ''' The result of the last validation, or Nothing before the first one.
    ''' </summary>
    Public ReadOnly Property ValidationResult As ValidationResultPresenter
        Get
            Return _validationResult
        End Get
    End Property

    Public Function Validate() As ValidationResultPresenter
        _validationResult = DoValidate()
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ValidationResult)))
        Return _validationResult
    End Function

    Public Overridable Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return Nothing
    End Function

    ''' <summary>
    ''' The header is the section's display name unless a presenter builds its own.
    ''' </summary>
    Friend Overridable Sub UpdateHeader()
        If _section IsNot Nothing Then Header = _section.DisplayName
    End Sub

    Public Overridable Sub UpdateVisibility()
        If _section IsNot Nothing Then Visibility = GetInitialVisibility(_section)
    End Sub

    Protected Overridable Function GetInitialVisibility(section As ProfileSection) As ProfileSectionVisibility
        If section.IsSuppressed Then Return ProfileSectionVisibility.Suppressed
        Return ProfileSectionVisibility.Visible
    End Function

    Protected Overridable Function DoValidate() As ValidationResultPresenter
        Return New ValidationResultPresenter(ServiceContainer)
    End Function

    ''' <summary>
    ''' Tells the tree that the header, the icon and the visibility may have changed.
    ''' </summary>
    Friend Sub RaiseEvents()
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Header)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IconResourceKey)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Visibility)))
    End Sub

    ''' <summary>
    ''' Called when the node is double-clicked; True when the click was handled.
    ''' </summary>
    Public Overridable Function OnDoubleClick() As Boolean
        Return False
    End Function

    Friend Overridable Function CreateContextMenu() As ProfileSectionContextMenuItem
        Return InternalCreateContextMenu()
    End Function

    Public Overridable Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = New ProfileSectionContextMenuItem(Me)
        ' One generic add item per child type the section's class declares.
        For Each attrib As ValidChildSectionTypeAttribute In _section.GetType().GetCustomAttributes(GetType(ValidChildSectionTypeAttribute), True)
            If attrib.ChildSectionType.IsAbstract Then Continue For
            menu.Children.Add(DirectCast(Activator.CreateInstance(GetType(AddChildSectionMenuItem(Of )).MakeGenericType(attrib.ChildSectionType), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing,
                                                                  {menu, $"{LocalizationPathForContextMenu}.Add{attrib.ChildSectionType.Name}MenuItem"}, Nothing), ProfileSectionContextMenuItem))
        Next
        If Not _section.IsBuiltinSection Then menu.Children.Add(New DeleteSectionContextMenuItem(menu))
        If _section.SupportsCommandLineApplication Then menu.Children.Add(New CopyCommandLineArgumentsContextMenu(menu))
        Return menu
    End Function

#Region "IDragDropItem"
    Public Overridable ReadOnly Property AllowedEffects As DragDropEffects Implements IDragDropItem.AllowedEffects
        Get
            If _section Is Nothing OrElse _section.IsBuiltinSection Then Return DragDropEffects.None
            Return DragDropEffects.Move
        End Get
    End Property

    ''' <summary>
    ''' The section that takes a dropped section of the given type: this one when the type is a
    ''' valid child, otherwise the parent's target.
    ''' </summary>
    Friend Overridable Function GetActualDropTarget(droppedSectionType As Type, keyStates As DragDropKeyStates) As ProfileSectionPresenter
        If _section.ValidDropTypes.Any(Function(t) t.IsAssignableFrom(droppedSectionType)) Then Return Me
        If _parent Is Nothing Then Return Nothing
        Return _parent.GetActualDropTarget(droppedSectionType, keyStates)
    End Function

    Public Overridable Function CanDrop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates) As DragDropEffects Implements IDragDropItem.CanDrop
        Dim dropped = TryCast(other, ProfileSectionPresenter)
        If dropped Is Nothing OrElse dropped Is Me OrElse dropped.Section.IsParentOf(_section) Then Return DragDropEffects.None
        If GetActualDropTarget(dropped.Section.GetType(), keyStates) Is Nothing Then Return DragDropEffects.None
        Return effects And DragDropEffects.Move
    End Function

    ''' <summary>
    ''' A dropped section moves into the drop target; dropped on a sibling, it goes after it.
    ''' </summary>
    Public Overridable Sub Drop(other As IDragDropItem, effects As DragDropEffects, keyStates As DragDropKeyStates) Implements IDragDropItem.Drop
        If CanDrop(other, effects, keyStates) = DragDropEffects.None Then Return
        Dim dropped = DirectCast(other, ProfileSectionPresenter)
        Dim target = GetActualDropTarget(dropped.Section.GetType(), keyStates)
        If target Is Me Then
            dropped.MoveTo(Me)
        Else
            dropped.MoveAfter(Me)
        End If
        ProfileEditorModePresenter?.RebuildAndEnqueueValidation()
    End Sub

    Public Overridable Function ShouldExpandOnHover(other As IDragDropItem) As Boolean Implements IDragDropItem.ShouldExpandOnHover
        Return TypeOf other Is ProfileSectionPresenter
    End Function

    Public Overridable Function SerializeToString() As String Implements IDragDropItem.SerializeToString
        Return Nothing
    End Function
#End Region

    Protected Overrides Sub Dispose(disposing As Boolean)
        If _children IsNot Nothing Then
            For Each child In _children.ToArray()
                child.Dispose()
            Next
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class

''' <summary>
''' Typed presenter: Section is the section type T.
''' </summary>
Public Class ProfileSectionPresenter(Of T As ProfileSection)
    Inherits ProfileSectionPresenter

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As T)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Sub New(modePresenter As ProfileEditorModePresenter, section As T)
        MyBase.New(modePresenter, section)
    End Sub

    Public Sub New(parent As ProfileSectionPresenter, section As T)
        MyBase.New(parent, section)
    End Sub

    Public Shadows ReadOnly Property Section As T
        Get
            Return CType(MyBase.Section, T)
        End Get
    End Property

End Class
