Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

''' <summary>
''' Represents a collection of VariableValidation types.
''' </summary>
Public Class VariableValidationPresenterCollection(Of T As VariableValidationType)
    Inherits ObservableCollection(Of VariableValidationPresenter)
End Class

''' <summary>
''' Represents a single validation type of a Variable. Ensures that all
''' of the necessary validation types exists.
''' </summary>
Public Class VariableValidationPresenter
    Inherits EditorDetailsPresenter(Of VariableEditorPresenter)

    ' The underlying model.
    Private _validationType As VariableValidationType

    ' The model as last committed, restored on revert.
    Private _committedValidationType As VariableValidationType

    ' The presenter values available to the system.
    Private _validationTypes As IEnumerable(Of VariableValidationTypePresenter)

    ' The currently selected ValidationTypePresenter.
    Private _validationTypePresenter As VariableValidationTypePresenter

    ' The currently selected ValidationTypeEditorPresenter.
    Private _validationTypeEditor As VariableValidationTypeEditorPresenter

    ''' <summary>
    ''' Allows derived classes to override the creation of a VariableValidationType.
    ''' </summary>
    Protected Overridable Function CreateValidationType() As VariableValidationType
        ' Runs from the base constructor path before a derived constructor's body, so an
        ' override must not depend on fields that constructor sets.
        Return New IsNotEmpty(Parent.SectionPresenter.Section)
    End Function

    ''' <summary>
    ''' Creates a new VariableValidationPresenter.
    ''' </summary>
    Public Sub New(ByVal parent As VariableEditorPresenter, ByVal validationType As VariableValidationType)
        MyBase.New(parent)

        ' Save the ValidationType. Create one if it is missing.
        If validationType Is Nothing Then
            ' With no validation given, a default IsNotEmpty is created.
            _validationType = CreateValidationType()
        Else
            _validationType = validationType
        End If

        _committedValidationType = _validationType

        ' Save the ValidationTypes.
        _validationTypes = VariableValidationTypePresenter.GetValidationTypes(parent.SectionPresenter)

        ' Sets the currently selected ValidationTypePresenter and creates
        ' the currently selected ValidationTypeEditorPresenter.
        RevertChanges()
    End Sub


    ''' <summary>
    ''' Exposes the ValidationType to the system.
    ''' </summary>
    Public ReadOnly Property ValidationType As VariableValidationType
        Get
            Return _validationType
        End Get
    End Property


    ''' <summary>
    ''' Exposes the available ValidationTypePresenters to the system.
    ''' </summary>
    Public ReadOnly Property ValidationTypes As IEnumerable(Of VariableValidationTypePresenter)
        Get
            Return _validationTypes
        End Get
    End Property

    ''' <summary>
    ''' Exposes the command that will allow users to remove their values.
    ''' </summary>
    Public Overridable ReadOnly Property DeleteCommand As CommandPresenterBase
        Get
            ' Each read returns a new command instance.
            Return New DeleteVariableValidationTypeCommand(Me)
        End Get
    End Property

    ''' <summary>
    ''' The presenter for the currently-selected ValidationType.
    ''' </summary>
    Public Property ValidationTypePresenter As VariableValidationTypePresenter
        Get
            Return _validationTypePresenter
        End Get
        Set(value As VariableValidationTypePresenter)
            ' Reselecting the same presenter changes nothing and flags nothing.
            If Me._validationTypePresenter Is value Then Exit Property

            _validationTypePresenter = value

            If _validationTypePresenter Is Nothing Then
                _validationTypeEditor = Nothing
            Else
                ' The model object is swapped for the selected presenter's object; the
                ' previous one is kept until commit so a revert can restore it.
                _validationType = _validationTypePresenter.VariableValidationType

                ' Creates a new Editor from the new Presenter.
                _validationTypeEditor = DirectCast(_validationTypePresenter.CreatePresenter(Me),
                                                   VariableValidationTypeEditorPresenter)
            End If

            ' Flags the change before raising notifications, so listeners see the new editor
            ' already in place.
            UserMadeChanges()
            OnPropertyChanged("ValidationTypePresenter")
            OnPropertyChanged("ValidationTypeEditor")
        End Set
    End Property

    ''' <summary>
    ''' The EditorPresenter for the currently selected ValidationType.
    ''' </summary>
    Public ReadOnly Property ValidationTypeEditor As VariableValidationTypeEditorPresenter
        Get
            Return _validationTypeEditor
        End Get
    End Property

    ''' <summary>
    ''' Commits changes in the editors.
    ''' The changes do not get written to the file until the system calls the ObveVik' CommitChanges method.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        ' Copy values from ViewModels to objects.
        If _validationTypeEditor IsNot Nothing Then _validationTypeEditor.CommitChanges()
        _committedValidationType = _validationType
    End Sub

    ''' <summary>
    ''' Reverts changes in the editors.
    ''' </summary>
    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        ' Reset the presenter to the next ground state.
        _validationType = _committedValidationType
        _validationTypePresenter = VariableValidationTypePresenter.FromVariableValidation(ValidationType)
        ' Rebuilt from the last committed type, so a revert after a selection restores
        ' the original type. CreatePresenter must return a
        ' VariableValidationTypeEditorPresenter, or the cast throws.
        _validationTypeEditor = DirectCast(_validationTypePresenter.CreatePresenter(Me),
                       VariableValidationTypeEditorPresenter)

        ' Fields are set directly rather than through the setter, so a revert does not flag
        ' changes.
        OnPropertyChanged("ValidationTypePresenter")
        OnPropertyChanged("ValidationTypeEditor")
    End Sub
End Class
