' Keeps editable copies of the exact-string rule's Value and CaseSensitive flag. Each setter acts
' only on a real change, and it calls UserMadeChanges before OnPropertyChanged so the parent
' editor is marked changed before listeners hear of it. CommitChanges pushes both fields to the
' model and RevertChanges pulls them back, each after the base class handles AllowEmptyValue.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class ExactStringValidationEditorPresenter
    Inherits AllowEmptyVariableValidationTypeEditorPresenter(Of ExactStringValidationType)

    Private _caseSensitive As Boolean
    Private _value As String

    Public Sub New(type As ExactStringValidationPresenter, parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub

    Public Property CaseSensitive As Boolean
        Get
            Return _caseSensitive
        End Get
        Set(value As Boolean)
            If _caseSensitive <> value Then
                _caseSensitive = value
                UserMadeChanges()
                OnPropertyChanged(NameOf(CaseSensitive))
            End If
        End Set
    End Property

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(value As String)
            ' Nothing and "" compare equal here, so switching between them neither marks the
            ' editor changed nor raises PropertyChanged.
            If _value <> value Then
                _value = value
                UserMadeChanges()
                OnPropertyChanged(NameOf(Value))
            End If
        End Set
    End Property

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        ' The model is updated only here, so edits stay local until the editor commits.
        ValidationTypePresenter.VariableValidationType.Value = _value
        ValidationTypePresenter.VariableValidationType.CaseSensitive = _caseSensitive
    End Sub

    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        ' Fields are assigned directly, not through the setters, so a revert raises no
        ' PropertyChanged and does not call UserMadeChanges.
        _value = ValidationTypePresenter.VariableValidationType.Value
        _caseSensitive = ValidationTypePresenter.VariableValidationType.CaseSensitive
    End Sub
End Class
