' Presents the editor for one profile section and the reference lists shown beside it.
' EditorPresenter works in two modes. When it is built with an EditorClosedDelegate, it holds
' edits as HasChanges until Close or Cancel hands a result to that delegate; otherwise every
' UserMadeChanges call commits at once and raises Committed. Commit refreshes the section's
' header, its visibility and the References list, while revert and activation reload
' ExternalReferences through an application task. ReferencesPresenter builds a ReferencePresenter
' for each outgoing reference, and selection changes flow through a throttled subject to rebuild a
' shared TargetSelector that writes one target into every selected reference.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.ProfileEditor.UsageProxy
Imports Y = SolbeLia.Library.Application.ApplicationBase

''' <summary>
''' Base presenter for a section editor. Subclasses supply EditorGroups and can override
''' AttachThrottledEvents, CommitChanges, RevertChanges, GetResult and the view hooks, keeping the
''' base steps when they call MyBase.
''' </summary>
Public Class EditorPresenter
    Inherits PresenterBase

    ''' <summary>
    ''' Constructor for the editor a view opens and closes. It creates the activate, close and
    ''' cancel commands bound to this presenter. Passing a non-null editorClosed switches the editor
    ''' into result mode.
    ''' </summary>
    Friend Sub New(section As ProfileSectionPresenter, editorClosed As EditorClosedDelegate, Optional hideAdvancedSettings As Boolean = False)
        MyBase.New(section.ServiceContainer)
        _ProfileEditorModePresenter = section.ProfileEditorModePresenter
        _Header = section.Header
        _Section = section
        ' This overridable call runs before a derived class's constructor body, so overrides can't
        ' rely on fields that constructor sets. It also runs before _EditorClosed and the commands
        ' below are assigned.
        AttachThrottledEvents()
        _EditorClosed = editorClosed
        ' In result mode the editor counts as changed from the start, so HasChanges is True before
        ' the user edits anything.
        If _EditorClosed IsNot Nothing Then _HasChanges = True
        _ActivateEditorCommand = New ActivateEditorCommand(Me)
        _CloseCommand = New CloseEditorCommand(Me)
        _CancelCommand = New CancelEditorCommand(Me)
        _HideAdvancedSettings = hideAdvancedSettings
        _ShowReferencesHelpCommand = New ShowHelpTopicCommand(ServiceContainer, "Profile_Sections", "ExternalReferences")
        ' The lambda reads SectionPresenter when clicked, so it copies the Id of whatever section
        ' is current then, not necessarily the one given to the constructor.
        _CopySectionIdToClipboardCommand = New Global.SolbeLia.Library.SimpleCommand(ServiceContainer, Sub() Clipboard.SetText(SectionPresenter.Section.Id)) With {.CanExecute = True}
    End Sub

    ''' <summary>
    ''' Lighter constructor. It sets no close delegate, so IsCreatedForResult is False and each
    ''' UserMadeChanges commits at once. It creates neither the activate, close and cancel commands
    ''' nor calls AttachThrottledEvents, and HideAdvancedSettings keeps its default False.
    ''' </summary>
    Friend Sub New(section As ProfileSectionPresenter)
        MyBase.New(section.ServiceContainer)
        _ProfileEditorModePresenter = section.ProfileEditorModePresenter
        _Header = section.Header
        _Section = section
        _ShowReferencesHelpCommand = New ShowHelpTopicCommand(ServiceContainer, "Profile_Sections", "ExternalReferences")
        _CopySectionIdToClipboardCommand = New Global.SolbeLia.Library.SimpleCommand(ServiceContainer, Sub() Clipboard.SetText(SectionPresenter.Section.Id)) With {.CanExecute = True}
    End Sub

    ''' <summary>
    ''' Raised as the last step of CommitChanges, after the header, visibility and References have
    ''' been refreshed.
    ''' </summary>
    Public Event Committed As EventHandler(Of EventArgs)

    Protected Sub OnCommitted(e As EventArgs)
        RaiseEvent Committed(Me, e)
    End Sub

    Public ReadOnly Property CopySectionIdToClipboardCommandToolTip As String
        Get
            ' The Id sits on its own line between two vbCrLf breaks, below the label and above the
            ' hint.
            Return $"Section id:{vbCrLf}{SectionPresenter.Section.Id}{vbCrLf}Click to copy Id to clipboard."
        End Get
    End Property

    Public ReadOnly Property CopySectionIdToClipboardCommand As Global.SolbeLia.Library.SimpleCommand

    Public ReadOnly Property ShowReferencesHelpCommand As ShowHelpTopicCommand

    ''' <summary>
    ''' True only when the section has a creating feature that reports IsReadOnly. A section with no
    ''' CreatedByFeature stays editable.
    ''' </summary>
    Public ReadOnly Property DisableEditor As Boolean
        Get
            Dim create = SectionPresenter.Section.CreatedByFeature
            If create Is Nothing Then Return False
            Return create.IsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Backed by _EditorClosed. Close calls it with False and the GetResult value, and Cancel calls
    ''' it with True and Nothing.
    ''' </summary>
    Protected ReadOnly Property EditorClosed As EditorClosedDelegate

    ''' <summary>
    ''' Backed by _ProfileEditorModePresenter, taken from the section in both constructors. Close,
    ''' Cancel and TryActivate report to it, and the reference selectors use it for new-section
    ''' requests and navigation.
    ''' </summary>
    Friend ReadOnly Property ProfileEditorModePresenter As ProfileEditorModePresenter

    ''' <summary>
    ''' The Friend setter lets the owner retarget the editor. SectionTypeName, DisableEditor, the
    ''' tooltip, the copy command and the reference lists all read through _Section, so they follow
    ''' the new section.
    ''' </summary>
    Public Property SectionPresenter As ProfileSectionPresenter
        Get
            Return _Section
        End Get
        Friend Set(value As ProfileSectionPresenter)
            _Section = value
        End Set
    End Property

    Public ReadOnly Property ActivateEditorCommand As ICommandPresenter
        Get
            Return _ActivateEditorCommand
        End Get
    End Property
    Public ReadOnly Property CancelCommand As ICommandPresenter
        Get
            Return _CancelCommand
        End Get
    End Property
    Public ReadOnly Property CloseCommand As ICommandPresenter
        Get
            Return _CloseCommand
        End Get
    End Property

    ''' <summary>
    ''' Cleared by both CommitChanges and RevertChanges. UserMadeChanges sets it again only in
    ''' result mode.
    ''' </summary>
    Public ReadOnly Property HasChanges As Boolean
        Get
            Return _HasChanges
        End Get
    End Property

    Public ReadOnly Property Header As String
        Get
            Return _Header
        End Get
    End Property

    ''' <summary>
    ''' Cuts the runtime type name at its first "Section". For example, "VariableGroupSection" gives
    ''' "VariableGroup". A name that starts with "Section" has index 0, fails the test and is
    ''' returned whole, as is a name without "Section".
    ''' </summary>
    Public ReadOnly Property SectionTypeName As String
        Get
            Dim typeName = _Section.Section.GetType().Name
            Dim index = typeName.IndexOf("Section")
            If index > 0 Then
                Return typeName.Substring(0, index)
            Else
                Return typeName
            End If
        End Get
    End Property

    ''' <summary>
    ''' The single test that separates result mode from commit-per-edit mode.
    ''' </summary>
    Public ReadOnly Property IsCreatedForResult As Boolean
        Get
            Return _EditorClosed IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' The base editor has no property groups and returns an empty array; subclasses override it to
    ''' supply theirs.
    ''' </summary>
    Public Overridable ReadOnly Property EditorGroups As IEnumerable(Of PropertyValueEditorGroupPresenter)
        Get
            Return New PropertyValueEditorGroupPresenter() {}
        End Get
    End Property

    ''' <summary>
    ''' PropertyChanged is raised only when the value really changes, so repeated equal writes stay
    ''' silent.
    ''' </summary>
    Public Property HideAdvancedSettings As Boolean
        Get
            Return _HideAdvancedSettings
        End Get
        Protected Set(value As Boolean)
            If _HideAdvancedSettings <> value Then
                _HideAdvancedSettings = value
                OnPropertyChanged(New PropertyChangedEventArgs("HideAdvancedSettings"))
            End If
        End Set
    End Property

#Region "References"
    ''' <summary>
    ''' False by default; subclasses override it.
    ''' </summary>
    Public Overridable ReadOnly Property IsFullSizeEditor As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' CommitChanges refreshes this list only when it is not Nothing.
    ''' </summary>
    Public ReadOnly Property References As ReferencesPresenter

    ''' <summary>
    ''' Reads the live count. UpdateExternalReferences raises the change notification for this
    ''' property after it refills the collection.
    ''' </summary>
    Public ReadOnly Property HasExternalReferences As Boolean
        Get
            Return _ExternalReferences.Count > 0
        End Get
    End Property

    Public ReadOnly Property ExternalReferences As IEnumerable(Of ExternalReferencePresenter)
        Get
            Return _ExternalReferences
        End Get
    End Property


    ''' <summary>
    ''' Filled only by UpdateExternalReferences. Each entry is disposed before the collection is
    ''' cleared.
    ''' </summary>
    Private ReadOnly _ExternalReferences As New ObservableCollection(Of ExternalReferencePresenter)

    ''' <summary>
    ''' Queues the reload as an application task, so the list changes when the queue reaches it, not
    ''' at call time. The null-conditional chain skips the reload entirely when there is no mode
    ''' presenter, mode or application. The task's token is passed to ReadExternalReferences.
    ''' </summary>
    Private Sub UpdateExternalReferences()
        ProfileEditorModePresenter?.Mode?.Application?.EnqueueTask(Sub(token)
                                                                          ' ToArray takes a snapshot, so disposal works on a
                                                                          ' copy rather than the collection being emptied
                                                                          ' right after.
                                                                          For Each d In _ExternalReferences.ToArray
                                                                              d.Dispose()
                                                                          Next
                                                                          _ExternalReferences.Clear()
                                                                          Dim xRefs = SectionPresenter.Section.ReadExternalReferences(token)
                                                                          For Each xRef In xRefs
                                                                              _ExternalReferences.Add(New ExternalReferencePresenter(ServiceContainer, xRef))
                                                                          Next
                                                                          ' The collection reports its own item changes.
                                                                          ' HasExternalReferences is a computed property and
                                                                          ' needs this explicit notification.
                                                                          OnPropertyChanged(New PropertyChangedEventArgs("HasExternalReferences"))
                                                                      End Sub, "Update external references", Nothing, Nothing, False, False)
    End Sub

#End Region

    ''' <summary>
    ''' Hook for subclasses; only the first constructor calls it.
    ''' </summary>
    Protected Overridable Sub AttachThrottledEvents()

    End Sub

    ''' <summary>
    ''' Funnel for every edit. In result mode it only marks the editor dirty and notifies; otherwise
    ''' it commits immediately, so each edit refreshes header, visibility and references and raises
    ''' Committed.
    ''' </summary>
    Friend Sub UserMadeChanges()
        If IsCreatedForResult Then
            _HasChanges = True
            OnPropertyChanged(New PropertyChangedEventArgs("HasChanges"))
        Else
            CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' Commits first, so the GetResult value handed to the delegate, with cancelled False, reflects
    ''' committed state. Only then does it tell the mode presenter the editor closed.
    ''' </summary>
    Friend Sub Close()
        CommitChanges()
        If _EditorClosed IsNot Nothing Then
            _EditorClosed(False, GetResult())
        End If
        _ProfileEditorModePresenter.EditorClosed()
    End Sub

    ''' <summary>
    ''' Reverts first, which clears HasChanges and queues an external reference reload. It then
    ''' reports cancellation with no result to the delegate, if any, and finally to the mode
    ''' presenter.
    ''' </summary>
    Friend Sub Cancel()
        RevertChanges()
        If _EditorClosed IsNot Nothing Then
            _EditorClosed(True, Nothing)
        End If

        OnPropertyChanged(New PropertyChangedEventArgs("SomeProperty"))

        _ProfileEditorModePresenter.EditorCancelled()
    End Sub

    ''' <summary>
    ''' The mode presenter decides whether this editor becomes active.
    ''' </summary>
    Friend Sub TryActivate()
        _ProfileEditorModePresenter.TryActivateEditor(Me)
    End Sub

    ''' <summary>
    ''' Base revert only resets the change flag and reloads external references. Overrides that skip
    ''' the base call lose both steps.
    ''' </summary>
    Protected Overridable Sub RevertChanges()
        _HasChanges = False
        OnPropertyChanged(New PropertyChangedEventArgs("HasChanges"))
        UpdateExternalReferences()
    End Sub

    ''' <summary>
    ''' Order of the base commit: clear the flag, refresh the section's header and visibility,
    ''' notify, rebuild References, and finally raise Committed, so handlers see the updated state.
    ''' </summary>
    Protected Overridable Sub CommitChanges()
        _HasChanges = False
        SectionPresenter.UpdateHeader()
        SectionPresenter.UpdateVisibility()
        OnPropertyChanged(New PropertyChangedEventArgs("HasChanges"))

        If References IsNot Nothing Then
            References.Update()
        End If

        OnCommitted(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' By default Close hands the section presenter itself to the close delegate.
    ''' </summary>
    Protected Overridable Function GetResult() As Object
        Return SectionPresenter
    End Function

    ''' <summary>
    ''' Nothing means the base editor offers no context menu for any control.
    ''' </summary>
    Public Overridable Function GetContextMenuFor(control As IPresenter) As IEnumerable(Of ICommandPresenter)
        Return Nothing
    End Function


#Region "View Related"
    ''' <summary>
    ''' Empty hook for subclasses.
    ''' </summary>
    Friend Overridable Sub Closed()

    End Sub

    ''' <summary>
    ''' After the base dispose, releases the SectionEditor object held since the last activation and
    ''' clears the field, so a second Dispose does nothing more.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        If _State IsNot Nothing Then
            _State.Dispose()
            _State = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Each activation reverts first, which drops pending flags and queues an external reference
    ''' reload. It then replaces _State with a new SectionEditor keyed by the section Id, or by the
    ''' section's type name when the Id is null or empty. The previous object is disposed first, so
    ''' only one is held at a time.
    ''' </summary>
    Friend Overridable Sub Activated()
        RevertChanges()
        Dim editorId = SectionPresenter.Section.Id
        If String.IsNullOrEmpty(editorId) Then
            editorId = SectionPresenter.Section.GetType.Name
        End If
        If _State IsNot Nothing Then _State.Dispose()
        _State = New UsageProxy.ProfileEditor.SectionEditor(editorId)
    End Sub

    ''' <summary>
    ''' The base implementation only writes the property's display name to the trace output.
    ''' </summary>
    Friend Overridable Sub OnProfileEditorPropertyChanged(p As SolbeLia.ObveVik.ProfileSectionProperty)
        Trace.WriteLine($"{p.DisplayName} changed")
    End Sub

    ''' <summary>
    ''' Nothing by default; subclasses may return a template per property editor.
    ''' </summary>
    Friend Overridable Function GetItemTemplate(propertyEditor As ProfileSectionPropertyEditorPresenter) As DataTemplate
        Return Nothing
    End Function

    ''' <summary>
    ''' A null editor gives an empty array; otherwise the list comes straight from the edited
    ''' property's PotentialValues.
    ''' </summary>
    Friend Overridable Function GetPoentialValuesFor(propertyEditor As ProfileSectionPropertyEditorPresenter) As IEnumerable(Of Object)
        If propertyEditor Is Nothing Then
            Return {}
        Else
            Return propertyEditor.Property.PotentialValues
        End If
    End Function
#End Region

    ''' <summary>
    ''' Lists the edited section's outgoing references and offers TargetSelector to set one target
    ''' for every selected reference at once.
    ''' </summary>
    Public Class ReferencesPresenter
        Inherits PresenterBase

        Friend Sub New(parent As EditorPresenter)
            MyBase.New(parent.ServiceContainer)
            _Editor = parent
            ' Each selection change is pushed into the subject. Throttle emits only after one
            ' second with no further change, so toggling several items quickly rebuilds the
            ' selector once. ObserveOnDispatcher moves UpdateSelector onto the dispatcher thread.
            _ReferenceSubject _
            .Throttle(SelectionThrottle) _
            .ObserveOnDispatcher _
            .Subscribe(Sub(r) UpdateSelector())
        End Sub

        Private _Subscription As IDisposable

        Private _Editor As EditorPresenter

        Private ReadOnly _Items As New ObservableCollection(Of ReferencePresenter)

        ''' <summary>
        ''' The quiet period for the throttle: one second.
        ''' </summary>
        Private Shared ReadOnly SelectionThrottle As New TimeSpan(0, 0, 1)

        ''' <summary>
        ''' Nothing until the first throttled selection change, and replaced by a new instance on
        ''' every change after that.
        ''' </summary>
        Private _TargetSelector As SelectedSectionProperty(Of ProfileSection)

        Private ReadOnly _ReferenceSubject As New System.Reactive.Subjects.Subject(Of ReferencePresenter)

        Public ReadOnly Property Editor As EditorPresenter
            Get
                Return _Editor
            End Get
        End Property
        Public ReadOnly Property Items As IEnumerable(Of ReferencePresenter)
            Get
                Return _Items
            End Get
        End Property
        Public ReadOnly Property TargetSelector As SelectedSectionProperty(Of ProfileSection)
            Get
                Return _TargetSelector
            End Get
        End Property

        ''' <summary>
        ''' Builds a new SelectedSectionProperty from closures over _Items, so each closure reads
        ''' the selection when the selector invokes it, not when it is built.
        ''' </summary>
        Private Sub UpdateSelector()
            Dim updateAction As Action = Sub()
                                             Dim selected = From r In _Items Where r.IsSelected Select r
                                             ' ToList fixes the set of references before any
                                             ' writes, because the query is lazy and
                                             ' UserMadeChanges can rebuild _Items through
                                             ' References.Update.
                                             Dim referenceUpdates = selected.ToList()

                                             ' Same sequence as a single reference's target
                                             ' change. The writes run first, and UserMadeChanges
                                             ' then marks the editor dirty or commits them.
                                             referenceUpdates.ForEach(Sub(r) r.Reference.Value = _TargetSelector.SelectedSectionRef)
                                             _Editor.UserMadeChanges()

                                             ' The IsSelected setter ignores equal values, so this
                                             ' only notifies for items whose selection was cleared
                                             ' in the meantime.
                                             referenceUpdates.ForEach(Sub(r) r.IsSelected = True)
                                         End Sub

            ' Offers targets only while each selected reference's target types include all of the
            ' first selected reference's types. If the first allows {A, B} and a later one allows
            ' only {A}, Except leaves {B} and the list is empty. If the later one allows {A, B,
            ' C}, the targets of both are merged. Distinct removes duplicates, and no selection
            ' gives an empty list.
            Dim enumerateSources = Function() As IEnumerable(Of ProfileSection)
                                       Dim result As New List(Of ProfileSection)
                                       Dim common As IEnumerable(Of Type) = Nothing
                                       For Each ref In _Items
                                           If ref.IsSelected Then
                                               Dim types = ref.Reference.PotentialTargetSectionTypes
                                               If common Is Nothing Then
                                                   common = types
                                               Else
                                                   If common.Except(types).Count > 0 Then
                                                       Return {}
                                                   End If
                                               End If

                                               result.AddRange(ref.Reference.GetPotentialTargets)
                                           End If
                                       Next
                                       Return result.Distinct
                                   End Function


            ' Uses the section's plain DisplayName, whereas the per-reference selectors go through
            ' GetDisplayName.
            Dim selectedSectionFactory = Function(s As ProfileSection)
                                             Return New SelectedSection(Of ProfileSection)(ServiceContainer, s, Function() s.DisplayName)
                                         End Function


            ' Shows a target only when every selected reference holds the same value: "a", "a"
            ' gives "a", while "a", "b" or no selection gives an empty string.
            Dim currentSection = Function() As String
                                     Dim values = From i In _Items Where i.IsSelected Select i.Reference.Value
                                     If values.Distinct.Count = 1 Then
                                         Return values.First
                                     Else
                                         Return String.Empty
                                     End If
                                 End Function

            ' Creating a new section and navigating to a section are routed to the mode presenter;
            ' the remaining optional slots are left Nothing.
            _TargetSelector = New SelectedSectionProperty(Of ProfileSection)(ServiceContainer,
                           updateAction,
                           AddressOf _Editor.ProfileEditorModePresenter.RequestEditorForNewSection,
                           enumerateSources,
                           Nothing,
                           currentSection,
                           AddressOf _Editor.ProfileEditorModePresenter.TrySetSelectedProfileSection,
                           Nothing,
                           selectedSectionFactory,
                           Nothing,
                           Nothing)

            ' CreateSections is called before PropertyChanged, so bindings pick up the selector
            ' only after that call.
            _TargetSelector.CreateSections()


            OnPropertyChanged(New PropertyChangedEventArgs("TargetSelector"))
        End Sub

        ''' <summary>
        ''' Rebuilds the list from the section's GetReferences. References that Create can't present
        ''' return Nothing and are skipped. New presenters start unselected, so any previous
        ''' selection is gone; the old items are cleared without being disposed.
        ''' </summary>
        Friend Sub Update()
            _Items.Clear()
            Dim sectionRefs = _Editor.SectionPresenter.Section.GetReferences()
            For Each ref In sectionRefs
                Dim presenter = ReferencePresenter.Create(ref, Me)
                If presenter IsNot Nothing Then _Items.Add(presenter)
            Next
        End Sub

        ''' <summary>
        ''' Called by ReferencePresenter.IsSelected only when the selection actually changes.
        ''' </summary>
        Friend Sub NotifySelectionsChanged(rp As ReferencePresenter)
            _ReferenceSubject.OnNext(rp)
        End Sub

        ''' <summary>
        ''' Returns -1 for a presenter that is no longer in _Items, for example after Update rebuilt
        ''' the list.
        ''' </summary>
        Public Function IndexOf(referencePresenter As ReferencePresenter) As Integer
            Return _Items.IndexOf(referencePresenter)
        End Function

    End Class

    ''' <summary>
    ''' One section that references the edited section, with a header, a path and a command that
    ''' navigates to it.
    ''' </summary>
    Public Class ExternalReferencePresenter
        Inherits PresenterBase

        Friend Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer, referencingSection As ProfileSection)
            MyBase.New(serviceContainer)

            ' Reverses ParentsAndSelf and, when more than two entries remain, drops the first two.
            ' A reversed list [a, b, c, d] becomes "c/d", while [a, b] stays "a/b".
            Dim breadCrumbs = referencingSection.ParentsAndSelf.Reverse()
            If breadCrumbs.Count > 2 Then
                breadCrumbs = breadCrumbs.Skip(2)
            End If
            _FullPath = String.Join("/", breadCrumbs.Select(Function(s) s.DisplayName))
            ' Only argument index 1 is used, so _FullPath keeps the joined path as it was.
            _FullPath = String.Format("{1}", referencingSection.TypeName, _FullPath)
            ' A section with TypeName X and DisplayName Y gets the header "(X) Y".
            _Header = $"({referencingSection.TypeName}) {referencingSection.DisplayName}"
            _ReferencingSection = referencingSection
            _GoToCommand = New Global.SolbeLia.Library.SimpleCommand(serviceContainer, AddressOf GotoSection) With {.CanExecute = True}
        End Sub

        Private _ReferencingSection As ProfileSection

        Private _GoToCommand As Global.SolbeLia.Library.SimpleCommand

        Private _Header As String

        Private _FullPath As String

        Private _IconResourceKey As String

        ''' <summary>
        ''' Records the jump through SectionEditor with the section's type name, then navigates
        ''' through the active mode's presenter. The DirectCasts throw InvalidCastException unless
        ''' ServiceContainer is an Application whose ActiveMode is a ProfileEditorMode.
        ''' </summary>
        Private Sub GotoSection()
            UsageProxy.ProfileEditor.SectionEditor.GotoReferencingSection(_ReferencingSection.TypeName)
            DirectCast(DirectCast(ServiceContainer, Application).ActiveMode, ProfileEditorMode).Presenter.GotoSelectedProfileSection(_ReferencingSection)
        End Sub

        Public ReadOnly Property ReferencingSection As ProfileSection
            Get
                Return _ReferencingSection
            End Get
        End Property

        Public ReadOnly Property GotoSectionCommand As Global.SolbeLia.Library.SimpleCommand
            Get
                Return _GoToCommand
            End Get
        End Property

        Public ReadOnly Property Header As String
            Get
                Return _Header
            End Get
        End Property

        Public ReadOnly Property FullPath As String
            Get
                Return _FullPath
            End Get
        End Property

        ''' <summary>
        ''' Reads the runtime type name of the referencing section on each access; _IconResourceKey
        ''' is not used.
        ''' </summary>
        Public ReadOnly Property IconResourceKey As String
            Get
                Return _ReferencingSection.GetType.Name
            End Get
        End Property

        ''' <summary>
        ''' Drops the section reference after the base dispose.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            _ReferencingSection = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Presents a reference whose source is a CreateSectionFeatureSection. Enabling or disabling
    ''' the presenter toggles that feature's IsSuppressed flag.
    ''' </summary>
    Public Class ParentProfileSectionReferencePresenter
        Inherits ReferencePresenter

        Friend Sub New(ref As ProfileSectionReference, parent As ReferencesPresenter, Optional sectionToDisplayInSelector As ProfileSection = Nothing)
            MyBase.New(ref, parent)

            ' Initialises through MyBase.IsEnabled, so the starting value comes from IsSuppressed
            ' without writing it back.
            MyBase.IsEnabled = Not DirectCast(Reference.Source, CreateSectionFeatureSection).IsSuppressed
        End Sub

        Public Overrides Property IsEnabled As Boolean
            Get
                Return MyBase.IsEnabled
            End Get
            Set(value As Boolean)
                ' Updates the feature's suppression before the base setter, which raises
                ' PropertyChanged only on a real change.
                DirectCast(Reference.Source, CreateSectionFeatureSection).IsSuppressed = Not value
                MyBase.IsEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' With several possible container types, the text ends in "into" with no container named.
        ''' With one, the container name is that type's name up to its last "Section", so
        ''' "VariableGroupSection" reads "into VariableGroup".
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                Dim s = DirectCast(Reference.Source, CreateSectionFeatureSection)
                If Reference.PotentialTargetSectionTypes.Count > 1 Then
                    Return $"Create {s.Section.TypeName} {s.Section.DisplayName} into"
                Else
                    Dim typeName = Reference.PotentialTargetSectionTypes.First
                    Dim containerName = typeName.Name.Substring(0, typeName.Name.LastIndexOf("Section"))
                    Return $"Create {s.Section.TypeName} {s.Section.DisplayName} into {containerName}"
                End If
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Chosen by Create when the created section is a ClassificationVariableSection. Its
    ''' description names the variable.
    ''' </summary>
    Public Class ClassificationVariableReferencePresenter
        Inherits ReferencePresenter

        Friend Sub New(ref As ProfileSectionReference, parent As ReferencesPresenter)
            MyBase.New(ref, parent)
        End Sub

        Public Overrides Property IsEnabled As Boolean
            Get
                Return MyBase.IsEnabled
            End Get
            Set(value As Boolean)
                DirectCast(Reference.Source, CreateSectionFeatureSection).IsSuppressed = Not value
                MyBase.IsEnabled = value
            End Set
        End Property

        Public Overrides ReadOnly Property Description As String
            Get
                Dim s = DirectCast(DirectCast(Reference.Source, CreateSectionFeatureSection).Section, ClassificationVariableSection)
                ' "?" stands in when the section has no variable yet.
                Dim varName = If(s.Variable Is Nothing, "?", s.Variable.Name)
                Return $"Add variable {varName} into classification"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Singleton formatter for String.Format. The text of a format item before the first colon is a
    ''' dotted property path read by reflection from the argument, and the text after it is an
    ''' ordinary format string.
    ''' </summary>
    Public Class ReflectionFormatProvider
        Implements IFormatProvider
        Implements ICustomFormatter

#Region "Singleton"

        Private Sub New()

        End Sub

        Private Shared ReadOnly _Instance As New ReflectionFormatProvider
        Public Shared ReadOnly Property Instance As ReflectionFormatProvider
            Get
                Return _Instance
            End Get
        End Property

#End Region


        ''' <summary>
        ''' For the item "{0:Instance.Name:upper}", String.Format passes "Instance.Name:upper".
        ''' Split at the first colon gives the path "Instance.Name" and the format "upper". Without
        ''' a colon the whole text is the path and the format is Nothing. A null format string, as
        ''' for "{0}", skips the walk and formats the argument itself.
        ''' </summary>
        Public Function Format(formatString As String, arg As Object, formatProvider As IFormatProvider) As String Implements ICustomFormatter.Format
            Dim fmt = formatString
            If formatString IsNot Nothing Then
                Dim p = formatString.Split({":"c}, 2)
                If p.Count = 1 Then
                    fmt = Nothing
                Else
                    fmt = p.Last()
                End If
                For Each propertyName In p.First.Split("."c)
                    ' A null value part-way down the path stops the walk and ends as "(null)".
                    If arg Is Nothing Then Exit For

                    ' GetProperty matches a public instance property by exact, case-sensitive
                    ' name. A name that matches nothing leaves arg unchanged and the walk moves on
                    ' to the next name.
                    Dim propInfo = arg.GetType.GetProperty(propertyName)
                    If propInfo IsNot Nothing Then arg = propInfo.GetValue(arg)
                Next
            End If

            If arg Is Nothing Then Return "(null)"

            Dim formattable = TryCast(arg, IFormattable)
            If formattable Is Nothing Then
                Return arg.ToString
            Else
                ' The provider passed in is this formatter when called through String.Format.
                ' GetFormat returns Nothing for other format types, so those lookups get nothing
                ' from here.
                Return formattable.ToString(fmt, formatProvider)
            End If
        End Function

        ''' <summary>
        ''' String.Format asks for ICustomFormatter and gets Me, which routes every format item
        ''' through Format.
        ''' </summary>
        Public Function GetFormat(formatType As Type) As Object Implements IFormatProvider.GetFormat
            If GetType(ICustomFormatter).IsAssignableFrom(formatType) Then
                Return Me
            Else
                Return Nothing
            End If
        End Function
    End Class

    ''' <summary>
    ''' Presents a plain ProfileSectionReference. Its description comes from the translation service
    ''' and is cached.
    ''' </summary>
    Public Class RegularReferencePresenter
        Inherits ReferencePresenter

        Friend Sub New(ref As ProfileSectionReference, parent As ReferencesPresenter)
            MyBase.New(ref, parent)
        End Sub

        Public Overrides Property IsEnabled As Boolean
            Get
                Return MyBase.IsEnabled
            End Get
            Set(value As Boolean)
                DirectCast(Reference.Source, CreateSectionFeatureSection).IsSuppressed = Not value
                MyBase.IsEnabled = value
            End Set
        End Property
        Private _Description As String

        Public Overrides ReadOnly Property Description As String
            Get
                ' Computed once and then cached. A missing translation shows the localization path
                ' itself. A found text is treated as a composite format with Reference.Source as
                ' argument 0, so "{0:Name}" with a source whose Name is X gives "X".
                If _Description Is Nothing Then
                    Dim descr = ServiceContainer.GetService(Of ITranslationProvider)().Translate(Reference.LocalizationPath)
                    If String.IsNullOrEmpty(descr) Then
                        _Description = Reference.LocalizationPath
                    Else
                        _Description = String.Format(ReflectionFormatProvider.Instance, descr, Reference.Source)
                        ' e.g. "Text for instance {Instance.Name:upper}"
                    End If
                End If
                Return _Description
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Base for one reference row. It owns a Target selector that writes to that reference and
    ''' reports selection changes to the parent list.
    ''' </summary>
    Public MustInherit Class ReferencePresenter
        Inherits PresenterBase

        Protected Sub New(ref As ProfileSectionReference, parent As ReferencesPresenter)
            MyBase.New(parent.ServiceContainer)
            _Reference = ref
            _Parent = parent
            CreateTargetProperty()
        End Sub

        ''' <summary>
        ''' Recomputed on each read from the parent's current list.
        ''' </summary>
        Public ReadOnly Property Index As Integer
            Get
                Return _Parent.IndexOf(Me)
            End Get
        End Property

        ''' <summary>
        ''' Starts enabled. The setter raises PropertyChanged only on a real change.
        ''' </summary>
        Private _IsEnabled As Boolean = True
        Public Overrides Property IsEnabled As Boolean
            Get
                Return _IsEnabled
            End Get
            Set(value As Boolean)
                If _IsEnabled <> value Then
                    _IsEnabled = value
                    OnPropertyChanged(New PropertyChangedEventArgs("IsEnabled"))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Chooses the presenter by exact runtime type, so subclasses of the listed reference types
        ''' fall to Case Else. A ParentProfileSectionReference is presented only when its
        ''' ParentSection is exactly a CreateSectionFeatureSection with a Section. A classification
        ''' variable gets its own presenter. A section with no parent, or one under a
        ''' UserDefinedProfileSection or a VariableGroupSection, gets the parent presenter.
        ''' Everything else returns Nothing, which Update skips.
        ''' </summary>
        Friend Shared Function Create(ref As ProfileSectionReference, parent As ReferencesPresenter) As ReferencePresenter
            Select Case ref.[GetType]
                Case GetType(ParentProfileSectionReference)
                    If ref.ParentSection.[GetType] Is GetType(CreateSectionFeatureSection) Then
                        Dim s = DirectCast(ref.ParentSection, CreateSectionFeatureSection)
                        If s.Section Is Nothing Then
                            Return Nothing
                        ElseIf s.Section.GetType Is GetType(ClassificationVariableSection) Then
                            Return New ClassificationVariableReferencePresenter(ref, parent)
                        ElseIf s.Section.Parent Is Nothing Then
                            Return New ParentProfileSectionReferencePresenter(ref, parent)
                        ElseIf s.Section.FindParent(Of UserDefinedProfileSection)() IsNot Nothing Then
                            Return New ParentProfileSectionReferencePresenter(ref, parent)
                        ElseIf s.Section.FindParent(Of VariableGroupSection)() IsNot Nothing Then
                            Return New ParentProfileSectionReferencePresenter(ref, parent)
                        Else
                            Return Nothing
                        End If
                    Else
                        Return Nothing
                    End If
                Case GetType(ProfileSectionReference)
                    Return New RegularReferencePresenter(ref, parent)
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' "?" marks a reference with no referenced section.
        ''' </summary>
        Public Overridable ReadOnly Property TargetDisplayName As String
            Get
                Dim t = Reference.ReferencedSection
                If t Is Nothing Then
                    Return "?"
                Else
                    Return GetDisplayName(t)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Cases are tested in order, so default variable groups and classification sections keep
        ''' their own name even when they are built in. Other built-in sections show their nearest
        ''' UserDefinedProfileSection ancestor's name, or "???" without one.
        ''' </summary>
        Protected Shared Function GetDisplayName(s As ProfileSection) As String
            Select Case True
                Case TypeOf s Is DefaultVariableGroupSection
                    Return s.DisplayName
                Case TypeOf s Is ClassificationSectionBase
                    Return s.DisplayName
                Case s.IsBuiltinSection
                    Dim parent = s.FindParent(Of UserDefinedProfileSection)()
                    If parent Is Nothing Then
                        Return "???"
                    Else
                        Return parent.DisplayName
                    End If
                Case Else
                    Return s.DisplayName
            End Select
        End Function

        Public MustOverride ReadOnly Property Description As String

        Public ReadOnly Property Reference As ProfileSectionReference

        Private _IsSelected As Boolean

        ''' <summary>
        ''' Reports to the parent only on a real change, which feeds the throttled selector rebuild.
        ''' </summary>
        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                If _IsSelected <> value Then
                    _IsSelected = value
                    _Parent.NotifySelectionsChanged(Me)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Name of the first possible target type, or "Unknown" when the reference lists none.
        ''' </summary>
        Public ReadOnly Property TargetTypeName As String
            Get
                Dim t = _Reference.PotentialTargetSectionTypes.FirstOrDefault
                If t Is Nothing Then
                    Return "Unknown"
                Else
                    Return t.Name
                End If
            End Get
        End Property


        ''' <summary>
        ''' The current value and the choices are read from the reference each time the selector
        ''' asks. This selector has no new-section or navigation callbacks, and names go through
        ''' GetDisplayName.
        ''' </summary>
        Private Sub CreateTargetProperty()
            Dim currentSection = Function() _Reference.Value
            ' The value is written first. In an editor not created for a result, UserMadeChanges
            ' then commits, raising Committed and updating References. In result mode it marks
            ' the editor dirty.
            Dim updateAction = Sub()
                                   _Reference.Value = _Target.SelectedSectionRef
                                   _Parent.Editor.UserMadeChanges()
                               End Sub

            Dim enumerateSources = Function() _Reference.GetPotentialTargets()
            Dim selectedSectionFactory = Function(s As ProfileSection)
                                             Return New SelectedSection(Of ProfileSection)(ServiceContainer, s, AddressOf GetDisplayName)
                                         End Function

            _Target = New SelectedSectionProperty(Of ProfileSection)(ServiceContainer,
                           updateAction,
                           Nothing,
                           enumerateSources,
                           Nothing,
                           currentSection,
                           Nothing,
                           selectedSectionFactory,
                           Nothing,
                           Nothing,
                           Nothing)

            _Target.CreateSections()
        End Sub

        ''' <summary>
        ''' A ProfileSection source shows its display name; any other source shows its runtime type
        ''' name.
        ''' </summary>
        Public ReadOnly Property SourceName As String
            Get
                If TypeOf (_Reference.Source) Is ProfileSection Then
                    Return DirectCast(_Reference.Source, ProfileSection).DisplayName
                Else
                    Return _Reference.Source.[GetType].Name
                End If
            End Get
        End Property

        Public ReadOnly Property Target As SelectedSectionProperty(Of ProfileSection)
            Get
                Return _Target
            End Get
        End Property

        Private _Target As SelectedSectionProperty(Of ProfileSection)

        Private ReadOnly _Parent As ReferencesPresenter
    End Class


#Region "Fields"

    ''' <summary>
    ''' The SectionEditor object created in Activated, disposed on the next activation or on
    ''' Dispose.
    ''' </summary>
    Private _State As IDisposable

    Private _Section As ProfileSectionPresenter
    Private _ActivateEditorCommand As ICommandPresenter
    Private _CancelCommand As ICommandPresenter
    Private _CloseCommand As ICommandPresenter
    Private _HasChanges As Boolean
    Private _Header As String
    Private _HideAdvancedSettings As Boolean

#End Region

End Class
