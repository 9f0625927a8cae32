' Drives the editor for a print-mode document export section. The user picks file-name and
' directory-name definition sections directly, or the section inherits them from its
' classification. Two SelectedSectionProperty objects are built while fields are initialized.
' Their store callbacks write the chosen section into the underlying section and raise change
' notifications for the inherited-value properties. The TargetDirectory and
' DirectoryNameDefinition editors are kept mutually exclusive, so a value in one disables the
' other, both on property changes and after a revert.
Imports SolbeLia.ObveVik

Public Class PrintModeDocumentExportEditorPresenter
    Inherits GenericEditorPresenter(Of ProfileSectionPresenter)

    ''' <summary>
    ''' Initialized by calling an instance method; in Visual Basic, field initializers run after
    ''' MyBase.New returns and before the rest of the constructor body, so CreateFileNameProperty
    ''' already sees the state set up by the base constructor.
    ''' </summary>
    Private _fileName As SelectedSectionProperty(Of FileNameDefinitionSection) = Me.CreateFileNameProperty

    Private _directoryName As SelectedSectionProperty(Of DirectoryNameDefinitionSection) = Me.CreateDirectoryNameProperty

    Friend Sub New(section As ProfileSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Public ReadOnly Property HasInheritedFileName As Boolean
        Get
            ' Inherited values exist only while nothing is explicitly selected, so this is False
            ' as soon as the user picks a file name directly, even if the classification defines
            ' one.
            Return InheritedFileName IsNot Nothing
        End Get
    End Property


    Public ReadOnly Property ClassificationName As String
        Get
            ' The cast requires the presenter's section to be a PrintModeDocumentExportSection;
            ' any other section type throws InvalidCastException here.
            Dim o = DirectCast(Me.SectionPresenter.Section, PrintModeDocumentExportSection)
            If o.Classification Is Nothing Then Return String.Empty

            Dim x = TryCast(o.Classification, FixedClassificationSection)
            Return o.Classification.DisplayName
        End Get
    End Property

    Public ReadOnly Property InheritedFileName As FileNameDefinitionSection
        Get
            ' An explicit selection overrides inheritance: if the user selected section A, this
            ' returns Nothing even when the classification defines section B, so the UI shows no
            ' inherited value.
            If _fileName.SelectedSection IsNot Nothing Then Return Nothing
            Dim o = DirectCast(Me.SectionPresenter.Section, PrintModeDocumentExportSection)
            If o.Classification Is Nothing Then Return Nothing
            Return o.Classification.FileNameDefinition
        End Get
    End Property

    Public ReadOnly Property HasInheritedDirectoryName As Boolean
        Get
            Return InheritedDirectoryName IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property InheritedDirectoryName As DirectoryNameDefinitionSection
        Get
            ' Same precedence rule as InheritedFileName: an explicitly selected directory name
            ' hides the classification's definition.
            If _directoryName.SelectedSection IsNot Nothing Then Return Nothing
            Dim o = DirectCast(Me.SectionPresenter.Section, PrintModeDocumentExportSection)
            If o.Classification Is Nothing Then Return Nothing
            Return o.Classification.DirectoryNameDefinition
        End Get
    End Property

    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        Return MyBase.IncludeEditor(editor)
    End Function

    Friend Overrides Sub OnProfileEditorPropertyChanged(p As ProfileSectionProperty)
        Select Case p.PropertyInfo.Name
            Case "TargetDirectory"
                Dim directoryName = Me("DirectoryNameDefinition")
                ' Any text in the target directory disables the name-definition editor and
                ' clearing it re-enables it, so only one way of naming the directory is active.
                If String.IsNullOrEmpty(p.Value) Then
                    directoryName.IsEnabled = True
                Else
                    directoryName.IsEnabled = False
                End If
            Case "DirectoryNameDefinition"
                Dim directory = Me("TargetDirectory")
                ' Clearing the definition re-enables the target directory. Setting a definition
                ' disables the target only when the target is empty, so a target that is already
                ' filled stays editable and the user can clear it.
                If String.IsNullOrEmpty(p.Value) Then
                    directory.IsEnabled = True
                ElseIf String.IsNullOrEmpty(directory.Value) Then
                    directory.IsEnabled = False
                End If
            ' The inherited values are computed from the classification, so all five bindings
            ' must be refreshed when it changes.
            Case "Classification"
                Me.OnPropertyChanged("ClassificationName")
                Me.OnPropertyChanged("HasInheritedFileName")
                Me.OnPropertyChanged("InheritedFileName")
                Me.OnPropertyChanged("HasInheritedDirectoryName")
                Me.OnPropertyChanged("InheritedDirectoryName")
        End Select
        ' The base handler runs after the local adjustments for every property name, including
        ' names not matched above.
        MyBase.OnProfileEditorPropertyChanged(p)
    End Sub

    Protected Overrides Sub RevertChanges()
        ' The base revert restores the values first, so the enable states below come from the
        ' reverted values rather than the edited ones.
        MyBase.RevertChanges()
        Dim targetEditor = Me("TargetDirectory")
        Dim definitionEditor = Me("DirectoryNameDefinition")

        ' Traced: target set gives target enabled and definition disabled; target empty with a
        ' definition set gives definition enabled and target disabled; both empty enables both.
        If String.IsNullOrEmpty(targetEditor.Value) Then
            definitionEditor.IsEnabled = True
            If String.IsNullOrEmpty(definitionEditor.Value) Then
                targetEditor.IsEnabled = True
            Else
                targetEditor.IsEnabled = False
            End If
        Else
            targetEditor.IsEnabled = True
            definitionEditor.IsEnabled = False
        End If
    End Sub

    Public ReadOnly Property FileName As SelectedSectionProperty(Of FileNameDefinitionSection)
        Get
            Return _fileName
        End Get
    End Property

    Public ReadOnly Property DirectoryName As SelectedSectionProperty(Of DirectoryNameDefinitionSection)
        Get
            Return _directoryName
        End Get
    End Property

    Protected Function CreateFileNameProperty() As SelectedSectionProperty(Of FileNameDefinitionSection)
        ' Declared before the lambdas so store can capture it; it is assigned further down and is
        ' only read when store is invoked after the property exists.
        Dim prop As SelectedSectionProperty(Of FileNameDefinitionSection) = Nothing
        Dim store = Sub()
                        ' Selecting a section turns InheritedFileName to Nothing, so its dependent
                        ' bindings are notified after the write; UserMadeChanges then marks the
                        ' editor as modified.
                        DirectCast(Me.SectionPresenter.Section, PrintModeDocumentExportSection).FileNameDefinition = prop.SelectedSection
                        Me.OnPropertyChanged("HasInheritedFileName")
                        Me.OnPropertyChanged("ClassificationName")
                        Me.OnPropertyChanged("InheritedFileName")
                        Me.UserMadeChanges()
                    End Sub
        Dim getExpression = Function() Me.SectionPresenter.Section.Property("FileNameDefinition").Expression
        ' Shows the parent and the section together, for example parent "Defaults" and section
        ' "Invoice" give "Defaults / Invoice".
        Dim displayName = Function(s As ProfileSection) String.Format("{0} / {1}", s.Parent.DisplayName, s.DisplayName)
        Dim createSelectedSection = Function(section As FileNameDefinitionSection) New SelectedSection(Of FileNameDefinitionSection)(ServiceContainer, section, displayName)
        Dim mode = Me.ProfileEditorModePresenter
        Dim createNewSection = Function(where As CreateNewSection) As FileNameDefinitionSection
                                   ' The parent type comes from a ParentSectionTypeAttribute on
                                   ' FileNameDefinitionSection, with inherited attributes
                                   ' included; without the attribute, or without a matching
                                   ' section under the root, nothing is created and Nothing is
                                   ' returned.
                                   Dim attributes = GetType(FileNameDefinitionSection).GetCustomAttributes(GetType(ParentSectionTypeAttribute), True).Cast(Of ParentSectionTypeAttribute)()
                                   If attributes.Count > 0 Then
                                       Dim parentSectionType As Type = attributes.First.ParentSectionType
                                       ' Only the first section of that type found under the root
                                       ' is used as the parent.
                                       Dim parentSection = Me.SectionPresenter.Section.Root.FindChildren(parentSectionType).FirstOrDefault
                                       If parentSection IsNot Nothing Then
                                           ' Validation stays suppressed while the child and its
                                           ' children are built; the Using block ends the
                                           ' suppression even though Return exits from inside it.
                                           Using mode.Mode.SuppressValidation
                                               Dim newSection = parentSection.AddChild(Of FileNameDefinitionSection)(
                                                   Function() mode.Mode.GetDefaultTargetFeature(parentSection), Nothing, Nothing)
                                               newSection.CreateChildren()
                                               ' A rebuild and validation are queued once, after
                                               ' the whole new subtree exists, rather than once per
                                               ' added child.
                                               mode.RebuildAndEnqueueValidation()
                                               Return newSection
                                           End Using
                                       End If
                                   End If
                                   Return Nothing
                               End Function
        ' The candidates are every FileNameDefinitionSection under the root section, not only
        ' those under the parent used for creation.
        Dim findSections = Function() Me.SectionPresenter.Section.RootSection.FindChildren(Of FileNameDefinitionSection)(Nothing)
        prop = New SelectedSectionProperty(Of FileNameDefinitionSection)(
            ServiceContainer,
            store,
            AddressOf mode.RequestEditorForNewSection,
            findSections,
            createNewSection,
            getExpression,
            AddressOf mode.GotoSelectedProfileSection,
            Nothing,
            createSelectedSection,
            Nothing,
            Nothing)
        ' Called before the property is returned, so the field and the FileName property receive
        ' an object whose sections are already created.
        prop.CreateSections()
        Return prop
    End Function

    Protected Function CreateDirectoryNameProperty() As SelectedSectionProperty(Of DirectoryNameDefinitionSection)
        Dim prop As SelectedSectionProperty(Of DirectoryNameDefinitionSection) = Nothing
        Dim store = Sub()
                        ' Mirrors the file-name store: the write clears InheritedDirectoryName, so
                        ' the dependent bindings are refreshed and the editor is marked as
                        ' changed.
                        DirectCast(Me.SectionPresenter.Section, PrintModeDocumentExportSection).DirectoryNameDefinition = prop.SelectedSection
                        Me.OnPropertyChanged("HasInheritedDirectoryName")
                        Me.OnPropertyChanged("ClassificationName")
                        Me.OnPropertyChanged("InheritedDirectoryName")
                        Me.UserMadeChanges()
                    End Sub
        Dim getExpression = Function() Me.SectionPresenter.Section.Property("DirectoryNameDefinition").Expression
        Dim displayName = Function(s As ProfileSection) String.Format("{0} / {1}", s.Parent.DisplayName, s.DisplayName)
        Dim createSelectedSection = Function(section As DirectoryNameDefinitionSection) New SelectedSection(Of DirectoryNameDefinitionSection)(ServiceContainer, section, displayName)
        Dim mode = Me.ProfileEditorModePresenter
        Dim createNewSection = Function(where As CreateNewSection) As DirectoryNameDefinitionSection
                                   Dim attributes = GetType(DirectoryNameDefinitionSection).GetCustomAttributes(GetType(ParentSectionTypeAttribute), True).Cast(Of ParentSectionTypeAttribute)()
                                   If attributes.Count > 0 Then
                                       Dim parentSectionType As Type = attributes.First.ParentSectionType
                                       Dim parentSection = Me.SectionPresenter.Section.Root.FindChildren(parentSectionType).FirstOrDefault
                                       If parentSection IsNot Nothing Then
                                           Using mode.Mode.SuppressValidation
                                               Dim newSection = parentSection.AddChild(Of DirectoryNameDefinitionSection)(
                                                   Function() mode.Mode.GetDefaultTargetFeature(parentSection), Nothing, Nothing)
                                               newSection.CreateChildren()
                                               ' Unlike the file-name version, this queues root
                                               ' validation directly on the application task queue
                                               ' instead of calling RebuildAndEnqueueValidation, so
                                               ' no rebuild is requested.
                                               mode.Mode.Application.EnqueueTask(Sub() mode.Root.BeginValidation(), "Enqueue validation", Nothing, Nothing, False, False)
                                               Return newSection
                                           End Using
                                       End If
                                   End If
                                   Return Nothing
                               End Function
        ' The candidates are every DirectoryNameDefinitionSection under the root section.
        Dim findSections = Function() Me.SectionPresenter.Section.RootSection.FindChildren(Of DirectoryNameDefinitionSection)(Nothing)
        prop = New SelectedSectionProperty(Of DirectoryNameDefinitionSection)(
            ServiceContainer,
            store,
            AddressOf mode.RequestEditorForNewSection,
            findSections,
            createNewSection,
            getExpression,
            AddressOf mode.GotoSelectedProfileSection,
            Nothing,
            createSelectedSection,
            Nothing,
            Nothing)
        prop.CreateSections()
        Return prop
    End Function

End Class
