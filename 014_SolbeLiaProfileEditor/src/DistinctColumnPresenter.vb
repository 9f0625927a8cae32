' Presents one distinct-column entry of a list variable type as a single column selection.
' Candidates are a Nothing entry followed by every column of the parent's selected list. Unlike
' filters, this does not exclude columns that other distinct entries already use. When the
' selection changes, the column is written into the section, the sibling presenters rebuild their
' properties, and the parent is flagged as changed.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public Class DistinctColumnPresenter
    Inherits PresenterBase

    Private _distinct As DistinctColumnSection
    Private _parent As ListVariableTypeEditorPresenter
    Private _column As SelectedSectionProperty(Of DataColumnSection)

    Public ReadOnly Property DistinctColumn As DistinctColumnSection
        Get
            Return _distinct
        End Get
    End Property

    ''' <summary>
    ''' _parent and _distinct are set before CreateProperties, because the candidate lambda reads
    ''' _parent when CreateSections fills the list.
    ''' </summary>
    Friend Sub New(parent As ListVariableTypeEditorPresenter, distinct As DistinctColumnSection)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
        _distinct = distinct
        CreateProperties()
    End Sub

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

    ''' <summary>
    ''' Sibling presenters call this after they change; it replaces _column with a new instance.
    ''' </summary>
    Protected Sub CreateProperties()
        CreateColumnProperty()
    End Sub

    Private Sub CreateColumnProperty()
        ' Rebuilds every other distinct-column presenter and skips itself, so its own property is
        ' not replaced inside its own change callback.
        Dim onSelectionChanged = Sub()
                                     _distinct.Column = _column.SelectedSection
                                     For Each distinctColumnPresenter As DistinctColumnPresenter In _parent.DistinctColumns
                                         If distinctColumnPresenter IsNot Me Then
                                             distinctColumnPresenter.CreateProperties()
                                         End If
                                     Next
                                     _parent.UserMadeChanges()
                                 End Sub
        ' Offers {Nothing} plus all columns of the selected list, or only {Nothing} when no list
        ' is selected. The same column can therefore be chosen by more than one distinct entry.
        Dim getSections = Function() As IEnumerable(Of DataColumnSection)
                              Dim sections As New List(Of DataColumnSection)
                              sections.Add(Nothing)
                              If _parent.SelectedList.SelectedSection IsNot Nothing Then
                                  For Each dataColumn As DataColumnSection In _parent.SelectedList.SelectedSection.Columns
                                      sections.Add(dataColumn)
                                  Next
                              End If
                              Return sections
                          End Function
        ' The display name is read through a lambda each time it is needed.
        Dim createSelectedSection = Function(section As DataColumnSection) New SelectedSection(Of DataColumnSection)(ServiceContainer, section, Function() section.Name)
        _column = New SelectedSectionProperty(Of DataColumnSection)(ServiceContainer,
                                                                    onSelectionChanged,
                                                                    Nothing,
                                                                    getSections,
                                                                    Nothing,
                                                                    Function() _distinct.ColumnRef,
                                                                    AddressOf Parent.Parent.ProfileEditorModePresenter.TrySetSelectedProfileSection,
                                                                    Nothing,
                                                                    createSelectedSection,
                                                                    Nothing,
                                                                    Nothing)
        ' PropertyChanged for "Column" tells bound views that the property object was replaced.
        _column.CreateSections()
        OnPropertyChanged(New PropertyChangedEventArgs("Column"))
    End Sub

End Class
