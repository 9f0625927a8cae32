' Edits an assignment section through three linked selectable properties: a lookup list, plus a
' key column and a value column taken from that list. The lookup property is built first because
' the column choices are computed from its current selection. Picking a new list writes it to the
' section, refreshes the header and rebuilds both column properties so their choices follow the
' new list. Each property writes the user's pick straight back to the section, and the generic
' editors for these three properties are left out.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library
Imports SolbeLia.ProfileEditor.Settings

Public Class AssignmentEditorPresenter
    Inherits GenericEditorPresenter(Of AssignmentSectionPresenter)

    Private _lookupTable As SelectedSectionProperty(Of ListSection)
    Private _keyColumn As SelectedSectionProperty(Of DataColumnSection)
    Private _valueColumn As SelectedSectionProperty(Of DataColumnSection)

    Friend Sub New(section As AssignmentSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
        ' Must run before CreateColumnProperties, because the column choice function dereferences
        ' _lookupTable.
        CreateLookupTableProperty()
        CreateColumnProperties()
    End Sub

    Public ReadOnly Property LookupTable As SelectedSectionProperty(Of ListSection)
        Get
            Return _lookupTable
        End Get
    End Property

    Public ReadOnly Property KeyColumn As SelectedSectionProperty(Of DataColumnSection)
        Get
            Return _keyColumn
        End Get
    End Property

    Public ReadOnly Property ValueColumn As SelectedSectionProperty(Of DataColumnSection)
        Get
            Return _valueColumn
        End Get
    End Property

    ''' <summary>
    ''' Returning False keeps these three properties out of the generic property editors, since this
    ''' presenter exposes them through its own SelectedSectionProperty objects instead.
    ''' </summary>
    Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
        Select Case editor.Property.PropertyInfo.Name
            Case "LookupTable", "ValueColumn", "KeyColumn"
                'These properties are modifies as part of the standard general editor
                Return False
        End Select
        Return MyBase.IncludeEditor(editor)
    End Function

    ''' <summary>
    ''' Builds a column selector whose choices come from the currently selected lookup list, with
    ''' the write-back and read-back supplied by the caller so one method serves both key and value.
    ''' </summary>
    Private Function CreateColumnProperty(userMadeChanges As Action, getCurrentValue As Func(Of DataColumnSection)) As SelectedSectionProperty(Of DataColumnSection)
        Dim columnProperty = New SelectedSectionProperty(Of DataColumnSection)(
            ServiceContainer, userMadeChanges, Nothing,
            Function()
                Dim columnSections As New List(Of DataColumnSection)
                ' A leading Nothing entry lets the user choose no column; with no list selected it
                ' is the only choice, and a list with columns A and B gives [Nothing, A, B].
                columnSections.Add(Nothing)
                If _lookupTable.SelectedSection IsNot Nothing Then
                    columnSections.AddRange(_lookupTable.SelectedSection.FindChildren(Of DataColumnSection)(Nothing))
                End If
                Return columnSections
            End Function,
            Nothing, Function() If(getCurrentValue() Is Nothing, String.Empty, getCurrentValue().Id),
            AddressOf ProfileEditorModePresenter.TrySetSelectedProfileSection, Nothing,
            Function(section) New SelectedSection(Of DataColumnSection)(SectionPresenter.ServiceContainer, section, Function(x) section.Name),
            Nothing, Nothing)
        ' Fills the choices now, so the list reflects the lookup table selected at the moment the
        ' property is built.
        columnProperty.CreateSections()
        Return columnProperty
    End Function

    Private Sub CreateColumnProperties()

        ' The setter lambda reads the field _keyColumn when it runs, so it always refers to the
        ' property object assigned here.
        _keyColumn = CreateColumnProperty(
            Sub() SectionPresenter.Section.KeyColumn = _keyColumn.SelectedSection,
            Function() SectionPresenter.Section.KeyColumn)

        ' Bindings hold the old property object, so the change notification makes them switch to
        ' the rebuilt one.
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(KeyColumn)))

        _valueColumn = CreateColumnProperty(
            Sub() SectionPresenter.Section.ValueColumn = _valueColumn.SelectedSection,
            Function() SectionPresenter.Section.ValueColumn)

        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(ValueColumn)))
    End Sub

    Private Sub CreateLookupTableProperty()
        _lookupTable = New SelectedSectionProperty(Of ListSection)(
            ServiceContainer,
            Sub()
                ' The section is updated first so the header and the rebuilt column choices both
                ' see the new list.
                SectionPresenter.Section.LookupTable = _lookupTable.SelectedSection
                SectionPresenter.UpdateHeader()
                CreateColumnProperties()
            End Sub, Nothing,
            Function()
                ' The choices are every ListSection under the root's Lists, with Nothing inserted
                ' at index 0 to allow clearing the lookup table.
                Dim listSections = SectionPresenter.Section.RootSection.Lists.FindChildren(Of ListSection)(Nothing).ToList()
                listSections.Insert(0, Nothing)
                Return listSections
            End Function,
            Function(where)
                ' Creates a new regular list for the section's default target feature with
                ' validation suppressed, then rebuilds and enqueues validation once, before the
                ' Using block ends on return.
                Using ProfileEditorModePresenter.Mode.SuppressValidation
                    Dim newliststSectionPresenter = SectionPresenter.Section.RootSection.Lists.RegularLists.AddChild(Of ListSection)(
                        Function() ProfileEditorModePresenter.Mode.GetDefaultTargetFeature(SectionPresenter.Section), Nothing, Nothing)
                    newliststSectionPresenter.CreateChildren()
                    ProfileEditorModePresenter.RebuildAndEnqueueValidation()
                    Return newliststSectionPresenter
                End Using
            End Function,
            Function()
                ' An unset lookup table is reported as an empty id.
                Return If(SectionPresenter.Section.LookupTable Is Nothing,
                           String.Empty, SectionPresenter.Section.LookupTable.Id)
            End Function, AddressOf ProfileEditorModePresenter.TrySetSelectedProfileSection, Nothing,
            Function(section) New SelectedSection(Of ListSection)(SectionPresenter.ServiceContainer, section, Function(x) section.Name),
            Nothing, Nothing)

        _lookupTable.CreateSections()
    End Sub


End Class
