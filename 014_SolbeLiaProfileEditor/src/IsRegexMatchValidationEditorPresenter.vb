' Keeps an editable copy of the regex rule's pattern string. The setter reports real edits to the
' parent editor and then to bindings. CommitChanges stores the copy in the model after the base
' class writes AllowEmptyValue, and RevertChanges reads it back the same way.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class IsRegexMatchValidationEditorPresenter
    Inherits AllowEmptyVariableValidationTypeEditorPresenter(Of IsRegexMatchValidationType)

    Private _value As String

    Public Sub New(type As IsRegexValidationPresenter, parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(value As String)
            ' Nothing and "" compare equal in VB, so an unset pattern changed to "" does not count
            ' as an edit.
            If _value <> value Then
                _value = value
                UserMadeChanges()
                OnPropertyChanged(NameOf(Value))
            End If
        End Set
    End Property

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        ValidationTypePresenter.VariableValidationType.Value = _value
    End Sub

    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        ' Assigns the field, not Value, so a revert marks nothing changed and raises no
        ' PropertyChanged.
        _value = ValidationTypePresenter.VariableValidationType.Value
    End Sub
End Class
