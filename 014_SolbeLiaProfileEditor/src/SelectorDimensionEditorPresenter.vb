' Edits a selector dimension section through buffered fields for name and description, and through
' a SelectedSectionProperty for the chosen variable. RevertChanges reloads the buffers from the
' section and rebuilds the variable property. CommitChanges writes the buffers back and refreshes
' the header. Setters ignore unchanged values and otherwise report edits via UserMadeChanges. The
' variable property's callbacks list every profile variable, create a new variable in the default
' group, and wrap sections as SelectedVariable. Each rebuild raises PropertyChanged for Variable,
' so bindings pick up the new object.
Imports SolbeLia.ObveVik
Imports System.ComponentModel

Public Class SelectorDimensionEditorPresenter : Inherits EditorPresenter(Of SelectorDimensionSectionPresenter)
    Private _displayName As String
    Private _name As String
    Private _variableRef As String
    Private _variable As SelectedSectionProperty(Of VariableSection)
    Private _description As String

    Friend Sub New(ByVal section As SelectorDimensionSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
        ' The variable selection is seeded from the section's stored VariableRef as soon as the
        ' base constructor has run.
        CreateVariableProperty(Me.SectionPresenter.Section.VariableRef)
    End Sub

    Public Sub DataEdited()
        UserMadeChanges()
    End Sub

    Public Property DisplayName As String
        Get
            Return _displayName
        End Get
        Set(value As String)
            ' Unlike the other setters, this one has no equality check and does not call
            ' UserMadeChanges. It pushes the value straight to the section presenter's header.
            _displayName = value
            Me.SectionPresenter.Header = value
        End Set
    End Property

    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        With Me.SectionPresenter.Section
            .Name = _name
            .Description = _description
            ' The stored reference comes from the current selection in Variable, not from the
            ' _variableRef field.
            .VariableRef = Me.Variable.SelectedSectionRef
        End With

        ' The header is refreshed only after the section's fields are written, so it reflects the
        ' committed values.
        Me.SectionPresenter.UpdateHeader()
    End Sub

    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        With Me.SectionPresenter.Section
            _name = .Name
            _description = .Description
            ' Rebuilding discards any variable picked since the last commit and restores the
            ' stored reference.
            CreateVariableProperty(.VariableRef)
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

    Public Property VariableRef As String
        Get
            Return _variableRef
        End Get
        Set(value As String)
            If _variableRef = value Then
                Return
            End If

            _variableRef = value
            UserMadeChanges()
        End Set
    End Property

    Public ReadOnly Property Variable As SelectedSectionProperty(Of VariableSection)
        Get
            Return _variable
        End Get
    End Property
    Private Sub VariableSelected()
        UserMadeChanges()
    End Sub
    ''' <summary>
    ''' Replaces _variable with a new object each time instead of mutating it, which is why
    ''' PropertyChanged is raised at the end.
    ''' </summary>
    Private Sub CreateVariableProperty(ByVal variableRef As String)
        _variable = New SelectedSectionProperty(Of VariableSection)(AddressOf VariableSelected, _
                                               AddressOf Me.ProfileEditorModePresenter.RequestEditorForNewSection, _
                                               Function() Me.SectionPresenter.Root.Section.Variables.AllVariables, _
                                               Function() As VariableSection
                                                              With Me.SectionPresenter.Root.Section.Variables
                                                                  ' The new variable is constructed with the default
                                                                  ' group as its parent and then added as that group's
                                                                  ' child.
                                                                  Dim newSection As New VariableSection(.DefaultGroup)
                                                                  .DefaultGroup.AddChild(newSection)
                                                                  Return newSection
                                                              End With
                                                          End Function, Nothing, _
                                               Function(section As VariableSection) New SelectedVariable(section), Nothing)

        ' CreateSections is given the reference to start from; an empty reference is passed after
        ' a cancelled creation.
        _variable.CreateSections(variableRef)
        OnPropertyChanged(New  System.ComponentModel.PropertyChangedEventArgs("Variable"))
    End Sub
    Private Sub RequestCreateNewVariable(ByVal variableTypeType As Type)
        Dim defaultGroup As DefaultVariableGroupSection = Me.SectionPresenter.Root.Profile.Root.Variables.DefaultGroup

        ' The group presenter is found from the default group section so that the new variable's
        ' presenter can be attached to the visible tree.
        Dim groupPresenter As DefaultVariableGroupSectionPresenter = CType(Me.SectionPresenter.Root.FindPresenter(defaultGroup), DefaultVariableGroupSectionPresenter)
        Dim newSection As New VariableSection(defaultGroup)
        defaultGroup.AddChild(newSection)
        ' The variable type is created by reflection, so variableTypeType must have a constructor
        ' that accepts the new VariableSection.
        newSection.VariableType = CType(Activator.CreateInstance(variableTypeType, newSection), SolbeLia.ObveVik.VariableType)
        Dim newPresenter As New VariableSectionPresenter(groupPresenter, newSection)
        ' The presenter is added before the editor opens, so the new variable already appears
        ' under its group while it is being edited.
        groupPresenter.Children.Add(newPresenter)
        Me.ProfileEditorModePresenter.RequestEditorForNewSection(newSection, _
                                                                 Sub(wasCancelled As Boolean, result As Object)
                                                                     If wasCancelled Then
                                                                         ' On cancel this removes the dimension's own section
                                                                         ' presenter and resets the selection to empty.
                                                                         Me.SectionPresenter.Remove()
                                                                         CreateVariableProperty(String.Empty)
                                                                     Else
                                                                         ' On success the dimension takes the new variable's
                                                                         ' header as its display name, selects the variable
                                                                         ' by Id, and flags the edit.
                                                                         DisplayName = newPresenter.Header
                                                                         CreateVariableProperty(newSection.Id)
                                                                         UserMadeChanges()
                                                                     End If
                                                                 End Sub, True)
    End Sub
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            If _description = value Then Return

            _description = value
            UsermadeChanges()
        End Set
    End Property

End Class
