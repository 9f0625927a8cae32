' Edits a variable input section. Setting DisplayName writes straight to the section presenter's
' header. The list of classifications that use the section is resolved at construction and again
' after a variable is selected. VariableKey only raises its property event and does not mark the
' editor as changed.
Imports SolbeLia.ObveVik
Imports System.ComponentModel

Public Class VariableInputEditorPresenter
    Inherits UserInterfaceElementEditorPresenter(Of VariableInputSection)

    Private _displayName As String
    Private _usedIn As IEnumerable(Of ClassificationSectionBase)
    Private _variableKey As String

    Public Sub New(section As VariableInputSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
        UpdateWhereUsed()
    End Sub

    Public Property DisplayName As String
        Get
            Return _displayName
        End Get
        Set(value As String)
            ' There is no change check or UserMadeChanges call, so the header changes at once,
            ' before any commit.
            _displayName = value
            SectionPresenter.Header = value
        End Set
    End Property

    Public ReadOnly Property UsedInClassifications As IEnumerable(Of ClassificationSectionBase)
        Get
            Return _usedIn
        End Get
    End Property

    Private Sub UpdateWhereUsed()
        ' The list is resolved again on every call, replacing the previous one, and bound views
        ' are told to refresh.
        _usedIn = SectionPresenter.Section.ResolveUsedInClassifications()
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(UsedInClassifications)))
    End Sub

    Private Sub VariableSelected()
        UserMadeChanges()
        UpdateWhereUsed()
    End Sub

    Public Property VariableKey As String
        Get
            Return _variableKey
        End Get
        Set(value As String)
            If _variableKey <> value Then
                _variableKey = value
                OnPropertyChanged(NameOf(VariableKey))
            End If
        End Set
    End Property

    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        Dim selectedVariable = Me.TypedEditor(Of VariableSection)("Variable").TypedValue
        OnPropertyChanged(NameOf(SectionPresenter))
    End Sub
End Class
