' Edits a selector type section: its name, its description and one value per column. Each column
' value is wrapped in a SelectorColumnValuePresenter that buffers the value, raises
' PropertyChanged and forwards edits to the owning editor. RevertChanges asks the section to
' update its column values, then rebuilds the wrappers. CommitChanges copies each wrapper's
' buffered value back to its SelectorColumnValue and sets the header from the name. TypePresenter
' is a plain name-and-Id snapshot of a selector type section.
Imports SolbeLia.ObveVik

''' <summary>
''' Buffers one column value for binding. The underlying SelectorColumnValue changes only when the
''' editor copies Value back during commit.
''' </summary>
Public Class SelectorColumnValuePresenter : Implements System.ComponentModel.INotifyPropertyChanged
    Private _parent As EditorPresenter
    Private _section As SelectorColumnValue
    Private _value As String
    Private _columnName As String

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub New(parent As EditorPresenter, ByVal columnValue As SelectorColumnValue, columnName As String)
        _parent = parent
        _section = columnValue
        _columnName = columnName
        ' The buffer starts from the section's current value, so a later equal assignment raises
        ' no notification.
        _value = columnValue.Value
    End Sub

    Public ReadOnly Property ColumnValue As SelectorColumnValue
        Get
            Return _section
        End Get
    End Property

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(value As String)
            If (_value = value) Then
                Return
            End If
            _value = value
            ' Bound views are notified before the parent editor is marked dirty.
            OnPropertyChanged("Value")
            UserMadeChanges()
        End Set
    End Property

    Public ReadOnly Property ColumnName As String
        Get
            Return _columnName
        End Get
    End Property

    Private Sub UserMadeChanges()
        ' With no parent editor, edits are kept locally but not reported.
        If _parent Is Nothing Then Return
        _parent.UserMadeChanges()
    End Sub

    ''' <summary>
    ''' With no argument, the compiler passes the caller's member name as the property name.
    ''' </summary>
    Private Sub OnPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = "")
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

Public Class SelectorTypeEditorPresenter : Inherits EditorPresenter(Of SelectorTypeSectionPresenter)
    Private _name As String
    Private _columnPresenters As List(Of SelectorColumnValuePresenter)
    Private _description As String

    Friend Sub New(ByVal section As SelectorTypeSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Public Sub DataEdited()
        UserMadeChanges()
    End Sub
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        ' The header is set directly from the buffered name, before the section's fields are
        ' written.
        Me.SectionPresenter.Header = _name
        With Me.SectionPresenter.Section
            .Name = _name
            .Description = _description

            ' Each wrapper writes back to the SelectorColumnValue it was built from, so wrappers
            ' made before the last revert still target their own values.
            For Each columnPresenter In Me._columnPresenters
                columnPresenter.ColumnValue.Value = columnPresenter.Value
            Next
        End With
    End Sub

    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        With Me.SectionPresenter.Section
            _name = .Name
            _description = .Description
            _columnPresenters = New List(Of SelectorColumnValuePresenter)()
            ' UpdateColumnValues runs before the loop so that ColumnValues is current when
            ' wrappers are built from it.
            .UpdateColumnValues()
            For Each columnValue In .ColumnValues
                Dim temp As New SelectorColumnValuePresenter(Me, columnValue, Me.SectionPresenter.Section.GetColumnName(columnValue.ColumnRef))
                ' The constructor already copied this value, so the setter returns early and
                ' neither notifies nor marks the editor dirty.
                temp.Value = columnValue.Value
                _columnPresenters.Add(temp)
            Next
        End With
    End Sub

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            If _name = value Then Return
            _name = value
            UserMadeChanges()
        End Set
    End Property

    Public Property ColumnValues() As List(Of SelectorColumnValuePresenter)
        Get
            Return _columnPresenters
        End Get
        Set(ByVal value As List(Of SelectorColumnValuePresenter))
            ' Replacing the list has no equality check, so it always notifies and marks the editor
            ' dirty.
            _columnPresenters = value
            OnPropertyChanged("ColumnValues")
            UserMadeChanges()
        End Set
    End Property
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            If _description = value Then Return
            _description = value
            UserMadeChanges()
        End Set
    End Property

End Class

''' <summary>
''' Holds copies of Name and Id taken at construction; later changes to the section are not
''' reflected.
''' </summary>
Public Class TypePresenter
    Public Property Name As String
    Public Property Id As String
    Public Sub New(section As SelectorTypeSection)
        Name = section.Name
        Id = section.Id
    End Sub
End Class
