Imports SolbeLia.ObveVik

''' <summary>
''' Editor of a list variable type: the list, and the filters and distinct columns on it.
''' </summary>
Public Class ListVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of ListVariableTypeSection)

    Friend Sub New(variableType As ListVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

    Private _selectedList As SelectedSectionProperty(Of ListSection)
    Private _columnFilters As System.Collections.ObjectModel.ObservableCollection(Of ColumnFilterPresenter)
    Private _distinctColumns As System.Collections.ObjectModel.ObservableCollection(Of DistinctColumnPresenter)

    ''' <summary>
    ''' The list the variable takes its values from.
    ''' </summary>
    Public ReadOnly Property SelectedList As SelectedSectionProperty(Of ListSection)
        Get
            Return _selectedList
        End Get
    End Property

    Public ReadOnly Property ColumnFilters As System.Collections.ObjectModel.ObservableCollection(Of ColumnFilterPresenter)
        Get
            Return _columnFilters
        End Get
    End Property

    Public ReadOnly Property DistinctColumns As System.Collections.ObjectModel.ObservableCollection(Of DistinctColumnPresenter)
        Get
            Return _distinctColumns
        End Get
    End Property

    ''' <summary>
    ''' The list, filters and distinct columns are read again from the variable type.
    ''' </summary>
    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        Dim type = VariableTypePresenter.VariableType
        Dim root = Parent.SectionPresenter.Section.RootSection
        _selectedList = New SelectedSectionProperty(Of ListSection)(ServiceContainer, AddressOf UserMadeChanges, Nothing,
                                                                    Function() root.FindChildren(Of ListSection)(),
                                                                    Nothing,
                                                                    Function() If(type.List Is Nothing, String.Empty, type.List.Id),
                                                                    Nothing, Nothing,
                                                                    Function(list) New SelectedSection(Of ListSection)(ServiceContainer, list, Function() list.DisplayName),
                                                                    Nothing, Nothing)
        _selectedList.CreateSections()
        _columnFilters = New System.Collections.ObjectModel.ObservableCollection(Of ColumnFilterPresenter)(
            type.FindImmediateChildren(Of ListFilterSection)().Select(Function(f) New ColumnFilterPresenter(Me, f)))
        _distinctColumns = New System.Collections.ObjectModel.ObservableCollection(Of DistinctColumnPresenter)(
            type.FindImmediateChildren(Of DistinctColumnSection)().Select(Function(d) New DistinctColumnPresenter(Me, d)))
    End Sub

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        VariableTypePresenter.VariableType.List = _selectedList.SelectedSection
    End Sub

End Class
