' Base classes for the per-rule editor presenters. The non-generic class holds the owning
' EditorPresenter and the rule's VariableValidationTypePresenter, forwards edit notices to the
' parent, and offers empty CommitChanges and RevertChanges hooks. The two generic classes narrow
' ValidationTypePresenter to the typed presenter through a Shadows property and add an
' AllowEmptyValue copy. Every override calls MyBase first, so base state is written or restored
' before a subclass's own fields. Only the AllowEmpty variant reports HasAllowsEmptyValueProperty
' as True.
Imports SolbeLia.Library
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public MustInherit Class VariableValidationTypeEditorPresenter
    Inherits PresenterBase

    Private _parent As EditorPresenter
    Private _type As VariableValidationTypePresenter

    ''' <summary>
    ''' parent is dereferenced for its ServiceContainer, so a Nothing parent fails here with
    ''' NullReferenceException.
    ''' </summary>
    Protected Sub New(type As VariableValidationTypePresenter, parent As EditorPresenter)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
        _type = type
    End Sub

    ''' <summary>
    ''' Stays False here and in VariableValidationTypeEditorPresenter(Of T), even though the latter
    ''' has an AllowEmptyValue property. Only AllowEmptyVariableValidationTypeEditorPresenter
    ''' overrides it to True.
    ''' </summary>
    Public Overridable ReadOnly Property HasAllowsEmptyValueProperty As Boolean
        Get
            Return False
        End Get
    End Property
    
    Public ReadOnly Property Parent As EditorPresenter
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property ValidationTypePresenter As VariableValidationTypePresenter
        Get
            Return _type
        End Get
    End Property

    ''' <summary>
    ''' End of the MyBase chain. There is nothing to copy at this level, so subclasses add their
    ''' fields after calling it.
    ''' </summary>
    Friend Overridable Sub CommitChanges()
        
    End Sub

    Friend Overridable Sub RevertChanges()
        
    End Sub

    ''' <summary>
    ''' Setters call this before OnPropertyChanged, so the owning editor is marked changed before
    ''' listeners react.
    ''' </summary>
    Protected Sub UserMadeChanges()
         Parent.UserMadeChanges()
    End Sub
    
End Class

Public MustInherit Class VariableValidationTypeEditorPresenter(Of T As VariableValidationType)
    Inherits VariableValidationTypeEditorPresenter

    ''' <summary>
    ''' Edit copy of the model flag. It is False until RevertChanges loads it.
    ''' </summary>
    Private _allowEmptyValue As Boolean

    Protected Sub New(type As VariableValidationTypePresenter(Of T), parent As EditorPresenter)
        MyBase.New(type, parent)

    End Sub

    ''' <summary>
    ''' Shadows rather than overrides. The cast cannot fail because the constructor only accepts
    ''' VariableValidationTypePresenter(Of T), and callers typed as the non-generic base still get
    ''' the untyped property.
    ''' </summary>
    Friend Shadows ReadOnly Property ValidationTypePresenter As VariableValidationTypePresenter(Of T)
        Get
            Return CType(MyBase.ValidationTypePresenter, VariableValidationTypePresenter(Of T))
        End Get
    End Property

    Public Property AllowEmptyValue As Boolean
        Get
            Return _allowEmptyValue
        End Get
        Set(value As Boolean)
            If _allowEmptyValue <> value Then
                _allowEmptyValue = value
                UserMadeChanges()
                OnPropertyChanged(NameOf(AllowEmptyValue))
            End If
        End Set
    End Property

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        ' TryCast returns Nothing when the model is not an AllowEmptyVariableValidationType, so
        ' the flag is skipped instead of throwing.
        Dim av As AllowEmptyVariableValidationType = TryCast(ValidationTypePresenter.VariableValidationType, AllowEmptyVariableValidationType)
        If av IsNot Nothing Then av.AllowEmptyValue = _allowEmptyValue
    End Sub

    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        Dim av As AllowEmptyVariableValidationType = TryCast(ValidationTypePresenter.VariableValidationType, AllowEmptyVariableValidationType)
        ' Same guard on reload. If the model has no flag, the edit copy keeps whatever it held.
        If av IsNot Nothing Then _allowEmptyValue = av.AllowEmptyValue
    End Sub
    
End Class

''' <summary>
''' The constraint on T guarantees the model carries AllowEmptyValue, which lets the members below
''' use it without a null check.
''' </summary>
Public MustInherit Class AllowEmptyVariableValidationTypeEditorPresenter(Of T As AllowEmptyVariableValidationType)
    Inherits VariableValidationTypeEditorPresenter

    Private _allowEmptyValue As Boolean

    Protected Sub New(type As VariableValidationTypePresenter(Of T), parent As EditorPresenter)
        MyBase.New(type, parent)

    End Sub

    Friend Shadows ReadOnly Property ValidationTypePresenter As VariableValidationTypePresenter(Of T)
        Get
            Return CType(MyBase.ValidationTypePresenter, VariableValidationTypePresenter(Of T))
        End Get
    End Property

    Public Overrides ReadOnly Property HasAllowsEmptyValueProperty As Boolean
        Get
            Return True
        End Get
    End Property

    Public Property AllowEmptyValue As Boolean
        Get
            Return _allowEmptyValue
        End Get
        Set(value As Boolean)
            If _allowEmptyValue <> value Then
                _allowEmptyValue = value
                UserMadeChanges()
                OnPropertyChanged(NameOf(AllowEmptyValue))
            End If
        End Set
    End Property

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        ' This CType cannot fail, because T is constrained to AllowEmptyVariableValidationType.
        CType(ValidationTypePresenter.VariableValidationType, AllowEmptyVariableValidationType).AllowEmptyValue = _allowEmptyValue
    End Sub

    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        ' Assigns the field, bypassing the setter, so restoring raises no PropertyChanged and does
        ' not call UserMadeChanges.
        _allowEmptyValue = ValidationTypePresenter.VariableValidationType.AllowEmptyValue
    End Sub
    
End Class
