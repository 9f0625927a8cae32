Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

''' <summary>
''' View model for the SelectorTypeRowsEditorView
''' </summary>
Public Class SelectorTypeListEditorPresenter
    Inherits ListEditorPresenter(Of SelectorTypeListSection)

    ' Children of this list item. Use the ObservableCollection to display changes to the User.
    Private _rows As ObservableCollection(Of SelectorTypeRowEditorPresenter)

    ''' <summary>
    ''' Both arguments go straight to the base editor; this class keeps no other state of its
    ''' own.
    ''' </summary>
    Friend Sub New(ByVal section As SelectorTypeListSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub


    ''' <summary>
    ''' Gets a list of available types from the ObveVik section.
    ''' </summary>
    Public ReadOnly Property SelectorTypes As List(Of TypePresenter)
        Get
            ' A new list of new TypePresenter wrappers is built on every read, so two reads
            ' never share item instances.
            Dim types As New List(Of TypePresenter)

            For Each type As SelectorTypeSection In SectionPresenter.Section.SelectorTypes
                types.Add(New TypePresenter(type))
            Next

            Return types
        End Get
    End Property

    ''' <summary>
    ''' Creates a new, empty row for the system to add into a form's table of values.
    ''' </summary>
    Public Sub AddNewRow()
        ' Every column id gets an empty string, so the new row has a cell for each column
        ' defined at this moment.
        Dim row As New SelectorTypeRowEditorPresenter(Me)

        For Each column As DataColumnSection In Columns
            row.Item(column.Id) = String.Empty
        Next
        ' _rows must already exist, which happens only after RevertChanges or the Rows setter
        ' has run.
        _rows.Add(row)

        ' Rows are new and have not been saved- UserMadeChanges needs to be called.
        UserMadeChanges()
    End Sub

    ''' <summary>
    ''' Put values into ObveVik objects here.
    ''' </summary>
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        ' Copy values from ViewModels to objects.
        If _rows Is Nothing Then Return
        ' The section's Rows list is replaced outright by newly built rows, so the stored
        ' order follows _rows and any row removed from _rows is gone after commit.
        With SectionPresenter.Section
            Dim _rowData As New List(Of SelectorTypeListRow)

            For Each row As SelectorTypeRowEditorPresenter In _rows
                Dim newItem As New SelectorTypeListRow

                row.CopyTo(newItem)
                _rowData.Add(newItem)
            Next
            .Rows = _rowData
        End With
    End Sub

    ''' <summary>
    ''' Any changes made by the user must be discarded here. Typically used when the user hits Cancel.
    ''' </summary>
    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        With SectionPresenter.Section
            Dim _profileRows As List(Of SelectorTypeListRow)

            ' Clear collection.
            _rows = Nothing

            ' Fetch values from the ObveVik section.
            _profileRows = SectionPresenter.Section.Rows
            ' A new collection instance is made on every revert, and rows are wrapped in the
            ' order the section stores them.
            _rows = New ObservableCollection(Of SelectorTypeRowEditorPresenter)

            ' Now that you have objects, create ViewModels from them.
            Dim _rowViewModel As SelectorTypeRowEditorPresenter

            For Each row As SelectorTypeListRow In _profileRows
                _rowViewModel = New SelectorTypeRowEditorPresenter(Me, row)

                _rows.Add(_rowViewModel)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Gets and sets the rows for use in the ViewModel.
    ''' </summary>
    Public Property Rows As ObservableCollection(Of SelectorTypeRowEditorPresenter)
        Get
            Return _rows
        End Get
        Set(ByVal value As ObservableCollection(Of SelectorTypeRowEditorPresenter))
            _rows = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the column definitions from the section.
    ''' </summary>
    Public ReadOnly Property Columns As IEnumerable(Of DataColumnSection)
        Get
            ' Read live from the section, so AddNewRow always uses the current column
            ' definitions.
            Return SectionPresenter.Section.Columns
        End Get
    End Property

End Class

''' <summary>
''' Adds nothing to the base editor; only forwards the section and the close callback.
''' </summary>
Public Class NumberGeneratorsEditorPresenter
    Inherits EditorPresenter(Of NumberGeneratorsSectionPresenter)
    Friend Sub New(section As NumberGeneratorsSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class

''' <summary>
''' Adds nothing to the base editor; only forwards the section and the close callback.
''' </summary>
Public Class ModesEditorPresenter
    Inherits EditorPresenter(Of ModesSectionPresenter)
    Friend Sub New(section As ModesSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub
End Class
