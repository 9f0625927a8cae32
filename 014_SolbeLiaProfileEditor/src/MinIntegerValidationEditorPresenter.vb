' Keeps an editable copy of the minimum-integer rule's bound. The setter flags the parent editor
' as changed and notifies bindings only on a real difference. CommitChanges pushes the bound to
' the model after the base class handles AllowEmptyValue, and RevertChanges pulls it back.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class MinIntegerValidationEditorPresenter
    Inherits AllowEmptyVariableValidationTypeEditorPresenter(Of MinIntegerValidationType)

    ''' <summary>
    ''' Default 0 until RevertChanges copies the model's bound. Until then, assigning 0 is ignored
    ''' as no change.
    ''' </summary>
    Private _value As Integer

    Public Sub New(type As MinIntegerValidationPresenter, parent As EditorPresenter)
        MyBase.New(type, parent)
    End Sub

    Public Property Value As Integer
        Get
            Return _value
        End Get
        Set(value As Integer)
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
        ' Field assignment, so reloading neither marks the editor changed nor raises
        ' PropertyChanged.
        _value = ValidationTypePresenter.VariableValidationType.Value
    End Sub
End Class
