' Presents one list filter and lets the user pick a data column and a variable for it, using two
' SelectedSectionProperty instances. Each candidate list starts with a Nothing entry. It then
' leaves out any column or variable that another filter of the same variable type already
' references. When either selection changes, the choice is written into the filter section and
' every sibling filter presenter rebuilds its properties, so their candidate lists drop the item
' just taken. The parent is then told that the user made changes.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public Class ColumnFilterPresenter
    Inherits PresenterBase

    Private _filter As ListFilterSection
    Private _parent As ListVariableTypeEditorPresenter
    Private _column As SelectedSectionProperty(Of DataColumnSection)
    Private _variable As SelectedSectionProperty(Of VariableSection)

    ''' <summary>
    ''' The fields must be assigned before CreateProperties runs, because CreateSections calls the
    ''' candidate lambdas, and those lambdas read _parent and _filter.
    ''' </summary>
    Friend Sub New(parent As ListVariableTypeEditorPresenter, filter As ListFilterSection)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
        _filter = filter
        CreateProperties()
    End Sub

    Public ReadOnly Property Filter As ListFilterSection
        Get
            Return _filter
        End Get
    End Property

    Public ReadOnly Property Parent As ListVariableTypeEditorPresenter
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property Column As SelectedSectionProperty(Of DataColumnSection)
        Get
            Return _column
        End Get
    End Property

    Public ReadOnly Property Variable As SelectedSectionProperty(Of VariableSection)
        Get
            Return _variable
        End Get
    End Property

    ''' <summary>
    ''' Builds the column property first and the variable property second. Sibling presenters call
    ''' it again after their own selection changes, which replaces both property objects with new
    ''' instances.
    ''' </summary>
    Protected Sub CreateProperties()
        CreateColumnProperty()
        CreateVariableProperty()
    End Sub

    Private Sub CreateVariableProperty()
        ' Stores the selection in the filter and then rebuilds every other filter presenter in the
        ' parent, so each one recomputes which variables are still free. This presenter is
        ' skipped, so the property being changed is not replaced while its own callback runs.
        Dim onSelectionChanged = Sub()
                                     _filter.Variable = _variable.SelectedSection
                                     For Each columnFilter As ColumnFilterPresenter In _parent.ColumnFilters
                                         If columnFilter IsNot Me Then
                                             columnFilter.CreateProperties()
                                         End If
                                     Next
                                     _parent.UserMadeChanges()
                                 End Sub
        ' For example, with variables V1, V2 and V3, if another filter references V2, this filter
        ' offers {Nothing, V1, V3}. That other filter still offers V2, because the IsNot Filter
        ' test excludes each filter's own reference.
        Dim getSections = Function() As IEnumerable(Of VariableSection)
                              Dim allVariables = _parent.Parent.SectionPresenter.Section.RootSection.Variables.AllVariables
                              Dim sections As New List(Of VariableSection)
                              ' The leading Nothing entry lets the user clear the variable
                              ' selection.
                              sections.Add(Nothing)
                              For Each candidate As VariableSection In allVariables
                                  Dim inUse As Boolean = False
                                  For Each listFilter As ListFilterSection In Parent.VariableTypePresenter.VariableType.ListFilters
                                      If listFilter IsNot Filter And listFilter.VariableRef = candidate.Id Then
                                          inUse = True
                                      End If
                                  Next
                                  If Not inUse Then
                                      sections.Add(candidate)
                                  End If
                              Next
                              Return sections
                          End Function
        ' Each candidate is wrapped in a SelectedVariable for display.
        Dim createSelectedSection = Function(section As VariableSection) As SelectedSection(Of VariableSection)
                                        Return New SelectedVariable(ServiceContainer, section)
                                    End Function
        Dim modePresenter = _parent.Parent.ProfileEditorModePresenter
        ' Adds a new variable to the root's default variable group, with its target feature taken
        ' from the mode's default for this filter's variable type. Validation is suppressed during
        ' AddChild and CreateChildren, so it does not run on the partly built section until the
        ' Using block ends.
        Dim createNewVariable = Function(where As CreateNewSection) As VariableSection
                                    Dim variableType = _parent.VariableTypePresenter.VariableType
                                    Dim newSection As VariableSection
                                    Dim defaultGroup = Parent.Parent.SectionPresenter.Section.RootSection.Variables.DefaultGroup
                                    Using modePresenter.Mode.SuppressValidation()
                                        Dim added = defaultGroup.AddChild(Of VariableSection)(Function() modePresenter.Mode.GetDefaultTargetFeature(variableType), Nothing, Nothing)
                                        added.CreateChildren()
                                        newSection = added
                                    End Using
                                    Return newSection
                                End Function
        ' Passes the selection callback, the mode presenter's new-section editor request, the
        ' candidate source, the creator, a getter for the filter's current variable reference and
        ' the mode presenter's navigation callback.
        _variable = New SelectedSectionProperty(Of VariableSection)(ServiceContainer,
                                                                    onSelectionChanged,
                                                                    AddressOf Parent.Parent.ProfileEditorModePresenter.RequestEditorForNewSection,
                                                                    getSections,
                                                                    createNewVariable,
                                                                    Function() _filter.VariableRef,
                                                                    AddressOf Parent.Parent.ProfileEditorModePresenter.TrySetSelectedProfileSection,
                                                                    Nothing,
                                                                    createSelectedSection,
                                                                    Nothing,
                                                                    Nothing)
        ' PropertyChanged is raised because _variable now holds a new object, so views bound to
        ' Variable must rebind.
        _variable.CreateSections()
        OnPropertyChanged(New PropertyChangedEventArgs("Variable"))
    End Sub

    Private Sub CreateColumnProperty()
        Dim onSelectionChanged = Sub()
                                     _filter.Column = _column.SelectedSection
                                     For Each columnFilter As ColumnFilterPresenter In _parent.ColumnFilters
                                         If columnFilter IsNot Me Then
                                             columnFilter.CreateProperties()
                                         End If
                                     Next
                                     _parent.UserMadeChanges()
                                 End Sub
        ' Column candidates come from the parent's currently selected list. When no list is
        ' selected, only the Nothing entry is offered.
        Dim getSections = Function() As IEnumerable(Of DataColumnSection)
                              Dim sections As New List(Of DataColumnSection)
                              sections.Add(Nothing)
                              If _parent.SelectedList.SelectedSection IsNot Nothing Then
                                  For Each dataColumn As DataColumnSection In _parent.SelectedList.SelectedSection.Columns
                                      Dim inUse As Boolean = False
                                      For Each listFilter As ListFilterSection In Parent.VariableTypePresenter.VariableType.ListFilters
                                          ' Applies the same exclusion as for variables: a column
                                          ' referenced by any other filter is hidden from this
                                          ' one.
                                          If listFilter IsNot Filter And listFilter.ColumnRef = dataColumn.Id Then
                                              inUse = True
                                          End If
                                      Next
                                      If Not inUse Then
                                          sections.Add(dataColumn)
                                      End If
                                  Next
                              End If
                              Return sections
                          End Function
        ' The display text is a lambda over section.Name, so it is read each time it is asked for
        ' rather than fixed when the wrapper is created.
        Dim createSelectedSection = Function(section As DataColumnSection) New SelectedSection(Of DataColumnSection)(ServiceContainer, section, Function() section.Name)
        ' Unlike the variable property, this passes Nothing for the new-section editor request and
        ' for the creator.
        _column = New SelectedSectionProperty(Of DataColumnSection)(ServiceContainer,
                                                                    onSelectionChanged,
                                                                    Nothing,
                                                                    getSections,
                                                                    Nothing,
                                                                    Function() _filter.ColumnRef,
                                                                    AddressOf Parent.Parent.ProfileEditorModePresenter.TrySetSelectedProfileSection,
                                                                    Nothing,
                                                                    createSelectedSection,
                                                                    Nothing,
                                                                    Nothing)
        _column.CreateSections()
        OnPropertyChanged(New PropertyChangedEventArgs("Column"))
    End Sub

End Class
