' Presenters and context-menu items for variables in the profile editor.
' VariableInputSectionPresenter validates an input that points at a variable. It turns dropped
' variables or variable groups into new input sections in the surrounding group box, and builds
' its header from the variable's name. AddToClassificationContextMenu collects the ids of the
' variables behind the selected section and offers one AddToClassificationContextMenuItem for each
' classification that references none of them. Executing such an item adds the variables, or the
' whole group, to that classification and rebuilds the profile. Every menu item reaches the
' selection through its SectionPresenter, and VariableGroupSectionPresenter is where these items
' are put into a group's context menu.
Imports System.Windows
Imports System.Windows.Input
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Presenter for a section that places a variable on a user interface element; Section.Variable can
''' be Nothing, and validation and the header both handle that case.
''' </summary>
Public Class VariableInputSectionPresenter
    Inherits UserInterfaceElementSectionPresenter(Of VariableInputSection)

#Region " Public Interface "
    Public Sub New(ByVal serviceContainer As IServiceContainer,
                   ByVal section As VariableInputSection)
        MyBase.New(serviceContainer, section)
    End Sub

    ''' <summary>
    ''' hideAdvancedSettings is not used here; the editor is always a VariableInputEditorPresenter
    ''' bound to this presenter and the given close callback.
    ''' </summary>
    Public Overrides Function CreateEditor(ByVal editorClosed As EditorClosedDelegate,
                                           ByVal hideAdvancedSettings As Boolean) As EditorPresenter
        Return New VariableInputEditorPresenter(Me, editorClosed)
    End Function

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Return MyBase.InternalCreateContextMenu()
    End Function
#End Region

#Region " Protected Interface "
    ''' <summary>
    ''' Starts from the base result and adds at most one error, for a missing variable, and at most
    ''' one warning, for an unused input; both can be reported together.
    ''' </summary>
    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim validationResult As ValidationResultPresenter = MyBase.DoValidate
        If Section.Variable Is Nothing Then
            validationResult.TryAddError(New SelectedVariableHasBeenDeletedError(ServiceContainer))
        End If
        If Section.IsUnused Then
            validationResult.TryAddWarning(New UnusedVariableWarning(ServiceContainer))
        End If
        Return validationResult
    End Function

    ''' <summary>
    ''' Variables and variable groups are accepted as a Move whatever effects and keyStates say;
    ''' every other item is judged by the base class.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal other As Interfaces.Application.IDragDropItem,
                                      ByVal effects As System.Windows.DragDropEffects,
                                      ByVal keyStates As System.Windows.DragDropKeyStates) As System.Windows.DragDropEffects
        Dim other_profile_section_presenter As ProfileSectionPresenter = TryCast(other, ProfileSectionPresenter)
        If other_profile_section_presenter IsNot Nothing AndAlso TypeOf other_profile_section_presenter.Section Is VariableSection Then
            Return DragDropEffects.Move
        ElseIf other_profile_section_presenter IsNot Nothing AndAlso TypeOf other_profile_section_presenter.Section Is VariableGroupSection Then
            Return DragDropEffects.Move
        End If

        Return MyBase.CanDrop(other, effects, keyStates)
    End Function

    ''' <summary>
    ''' After handling a variable or group drop, control still falls through to the base Drop, so
    ''' base behaviour runs for every dropped item.
    ''' </summary>
    Public Overrides Sub Drop(ByVal other As IDragDropItem,
                              ByVal effects As DragDropEffects,
                              ByVal keyStates As DragDropKeyStates)
        Dim other_profilesectionpresenter As ProfileSectionPresenter = TryCast(other, ProfileSectionPresenter)
        If other_profilesectionpresenter IsNot Nothing Then
            ' New inputs become siblings of this input inside its parent group box, not children
            ' of this input; when Parent is Nothing nothing is added.
            Dim parent_group As GroupBoxSection = DirectCast(Section.Parent, GroupBoxSection)
            If parent_group IsNot Nothing Then
                If TypeOf other_profilesectionpresenter.Section Is VariableSection Then
                    Dim variable_section As VariableSection = DirectCast(other_profilesectionpresenter.Section, VariableSection)
                    ' The input is created first and its Variable set afterwards; the header is
                    ' then refreshed through the presenter lookup, which is checked for Nothing
                    ' before use.
                    Dim variable_input_section As VariableInputSection = parent_group.AddChild(Of VariableInputSection)()
                    variable_input_section.Variable = variable_section
                    Dim parentpresenter As ProfileSectionPresenter = RootSectionPresenter.FindPresenter(variable_input_section)
                    If parentpresenter IsNot Nothing Then
                        parentpresenter.UpdateHeader()
                    End If
                End If

                ' A dropped group gets a new group box under the nearest UserInterfaceSection
                ' above the parent group, headed with the group's display name and filled with one
                ' input per variable of the group.
                If TypeOf other_profilesectionpresenter.Section Is VariableGroupSection Then
                    Dim variable_group_section As VariableGroupSection = DirectCast(other_profilesectionpresenter.Section, VariableGroupSection)

                    Dim group_box_section As GroupBoxSection = parent_group.FindParent(Of UserInterfaceSection).AddChild(Of GroupBoxSection)()
                    group_box_section.Header = variable_group_section.DisplayName
                    Dim parentpresenter As ProfileSectionPresenter = RootSectionPresenter.FindPresenter(group_box_section)
                    If parentpresenter IsNot Nothing Then
                        parentpresenter.UpdateHeader()
                    End If

                    For Each child_variable As VariableSection In variable_group_section.FindChildren(Of VariableSection)()
                        ' Copying the loop variable gives the lambda below its own reference for
                        ' this pass.
                        Dim v As VariableSection = child_variable
                        ' Skips a variable that already has an input among this section's
                        ' children, compared by reference; for a group holding A and B where A
                        ' already has one, only B gets a new input.
                        If Section.FindChildren(Of VariableInputSection)().Where(Function(x As VariableInputSection) x.Variable Is v).FirstOrDefault Is Nothing Then
                            ' Add an input for this variable
                            Dim varInput = group_box_section.AddChild(Of VariableInputSection)()
                            varInput.Variable = v

                            Dim pres As ProfileSectionPresenter = RootSectionPresenter.FindPresenter(varInput)
                            If pres IsNot Nothing Then
                                pres.UpdateHeader()
                            End If
                        End If
                    Next
                End If
            End If
        End If
        MyBase.Drop(other, effects, keyStates)
    End Sub

    ''' <summary>
    ''' Does nothing while suppressed. For example, a header "Width" with variable name "W" becomes
    ''' "Width (W)", and an empty header becomes just "W"; without a variable the placeholder text
    ''' is shown and the icon key is left unchanged.
    ''' </summary>
    Friend Overrides Sub UpdateHeader()
        If Not IsSuppressed Then
            If Section.Variable IsNot Nothing Then

                If String.IsNullOrEmpty(Section.Header) Then
                    Header = Section.Variable.Name
                Else
                    Header = String.Format("{0} ({1})", Section.Header, Section.Variable.Name)
                End If

                IconResourceKey = Section.Variable.Type.GetType
            Else
                Header = "(Unknown or suppressed variable)"
            End If
        End If
    End Sub
#End Region

#Region " Private Interface "
#End Region

End Class

''' <summary>
''' Submenu listing the classifications that the selected variables could be added to; it can only
''' be executed when it has at least one entry.
''' </summary>
Public Class AddToClassificationContextMenu
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.AddToClassificationMenuItem")
        CreateChildren()
        ' CanExecute follows the children. Update sets it again after rebuilding the
        ' children.
        If Me.Children.Count > 0 Then
            Me.CanExecute = True
        Else
            Me.CanExecute = False
        End If
    End Sub

    ''' <summary>
    ''' The first branch that matches wins, so a VariableInputSection takes its own branch before
    ''' the general UserInterfaceElementSection search of child inputs; a group's loop casts every
    ''' child to VariableSection.
    ''' </summary>
    Private Sub CreateChildren()
        Dim variableIds As List(Of String) = New List(Of String)
        If TypeOf SectionPresenter.Section Is VariableGroupSection Then
            For Each varsection As VariableSection In SectionPresenter.Section.Children
                variableIds.Add(varsection.Id)
            Next
        ElseIf TypeOf SectionPresenter.Section Is VariableSection Then
            variableIds.Add(SectionPresenter.Section.Id)
        ElseIf TypeOf SectionPresenter.Section Is VariableInputSection Then
            Dim varInput As VariableInputSection = DirectCast(SectionPresenter.Section, VariableInputSection)
            Dim variable As VariableSection = varInput.Variable
            If variable IsNot Nothing Then
                variableIds.Add(variable.Id)
            End If
        ElseIf TypeOf SectionPresenter.Section Is UserInterfaceElementSection Then
            For Each varInputSection As VariableInputSection In SectionPresenter.Section.FindChildren(Of VariableInputSection)()
                Dim variable As VariableSection = varInputSection.Variable
                If variable IsNot Nothing Then
                    variableIds.Add(variable.Id)
                End If
            Next
        End If

        ' A classification is offered only if none of its referenced variables shares an id with
        ' the selection; for ids {v1, v2} and a classification referencing {v2, v3} the
        ' intersection has one element, so it is left out. With no collected ids, every
        ' classification is offered.
        Dim fn = Sub(section As ClassificationSectionBase)
                     Dim variableInClassification As Boolean = False
                     'Check if any of the variables referenced by the classification matches one of the current variables
                     If variableIds.Intersect(section.ResolveReferencedVariables.Select(Function(v) v.Id)).Count > 0 Then
                         variableInClassification = True
                     End If

                     If Not variableInClassification Then
                         Children.Add(New AddToClassificationContextMenuItem(Me, section))
                     End If
                 End Sub

        ' Without a root section no entries are created, which leaves CanExecute False.
        Dim root_section = SectionPresenter.Section.RootSection
        If root_section IsNot Nothing Then
            For Each classifications_section In root_section.Classifications.Children
                For Each classification_section In classifications_section.FindChildren(Of ClassificationSectionBase)()
                    fn(classification_section)
                Next
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return GetType(ClassificationSectionBase)
        End Get
    End Property

    ''' <summary>
    ''' Clearing before CreateChildren keeps repeated updates from duplicating entries, and
    ''' CanExecute is recomputed from the rebuilt list.
    ''' </summary>
    Public Overrides Sub Update()
        MyBase.Update()
        Children.Clear()
        CreateChildren()
        Me.CanExecute = Me.Children.Count > 0
    End Sub
End Class

''' <summary>
''' Menu entry for one classification; executing it adds the selected variable, variables or group
''' to that classification.
''' </summary>
Public Class AddToClassificationContextMenuItem
    Inherits ProfileSectionContextMenuItem

    Private _classification As ClassificationSectionBase

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem,
                  ByVal classification As ClassificationSectionBase)
        MyBase.New(parent, parent.SectionPresenter)
        Me.CanExecute = True
        ' Indents the header by two spaces for each level between the classification and its
        ' ClassificationsSection ancestor; a direct child gets none and a grandchild gets two.
        Dim spaceCount = 0
        Dim checkSection As ProfileSection = classification
        While Not (TypeOf checkSection.Parent Is ClassificationsSection)
            checkSection = checkSection.Parent
            spaceCount += 2
        End While

        Me.Header = New String(" "c, spaceCount) + classification.FullDisplayName
        _classification = classification
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return _classification.GetType
        End Get
    End Property

    Private Sub CreateChildren()
        For Each childClassification As ClassificationSectionBase In _classification.Children
            Dim variableIsInUse As Boolean = False
            'Does this variable exist anywhere in our classification
            For Each var In childClassification.Variables
                If var.HasVariable(DirectCast(SectionPresenter.Section, VariableSection)) Then
                    variableIsInUse = True
                    Exit For
                End If
            Next
            'If it doesn't, add a menu item for this classification
            If variableIsInUse = False Then
                Children.Add(New AddToClassificationContextMenuItem(Me, childClassification))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Called when the menu is clicked
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' Kept as a lambda so the default target feature is worked out for the selected section
        ' only when AddChild uses it.
        Dim defaultTargetFeature =
            Function()
                Return SectionPresenter.ProfileEditorModePresenter.Mode.GetDefaultTargetFeature(SectionPresenter.Section)
            End Function
        Dim variables As New List(Of VariableSection)
        'The selected item is a variablegroup, add the group and not the variables of the group
        If TypeOf SectionPresenter.Section Is VariableGroupSection Then
            ' A group is added as one group reference instead of its member variables, and the
            ' method returns right after the rebuild.
            _classification.ClassificationVariables.AddChild(Of ClassificationVariableGroupSection)(defaultTargetFeature).VariableGroup = DirectCast(SectionPresenter.Section, VariableGroupSection)
            'Rebuild the profile so that the variables show up in case the name is the same
            ProfileEditorModePresenter.Mode.Rebuild()
            Return
        ElseIf TypeOf SectionPresenter.Section Is VariableSection Then
            variables.Add(DirectCast(SectionPresenter.Section, VariableSection))
        ElseIf TypeOf SectionPresenter.Section Is VariableInputSection Then
            Dim variableInput As VariableInputSection = DirectCast(SectionPresenter.Section, VariableInputSection)
            Dim variable As VariableSection = variableInput.Variable
            If variable IsNot Nothing Then
                variables.Add(variable)
            End If
        ElseIf TypeOf SectionPresenter.Section Is UserInterfaceElementSection Then
            For Each varInputSection As VariableInputSection In SectionPresenter.Section.FindChildren(Of VariableInputSection)()
                Dim variable As VariableSection = varInputSection.Variable
                If variable IsNot Nothing Then
                    variables.Add(variable)
                End If
            Next
        End If
        ' For the other selection types the collected variables are added one by one; an input
        ' with no variable contributes nothing.
        Dim allFeatures = SectionPresenter.Section.RootSection.Features
        'Add the selected variables to the classification
        For Each variable In variables
            'Only add the variable if we have not yet added it somewhere in the classification
            If _classification.IsVariableInUse(variable) = False Then
                _classification.ClassificationVariables.AddChild(Of ClassificationVariableSection)(defaultTargetFeature).Variable = variable
            End If
        Next
        'Rebuild the profile so that the variables show up in case the name is the same
        ProfileEditorModePresenter.Mode.Rebuild()
    End Sub
End Class

''' <summary>
''' Base presenter for variable group sections; it adjusts the inherited context menu for variables
''' and classifications.
''' </summary>
Public MustInherit Class VariableGroupSectionPresenter(Of T As VariableGroupSection)
    Inherits ProfileSectionPresenter(Of T)

#Region " Public Interface "
    Protected Sub New(ByVal modePresenter As ProfileEditorModePresenter,
                     ByVal section As T)
        MyBase.New(modePresenter, section)
    End Sub

    Protected Sub New(ByVal serviceContainer As IServiceContainer,
                     ByVal section As T)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim contextMenu = MyBase.InternalCreateContextMenu
        ' The type test is exact, so only an item of exactly AddChildSectionMenuItem(Of
        ' VariableSection) is replaced, not a subclass of it.
        Dim addGroups = contextMenu.Children.Where(Function(item) item.[GetType]() Is GetType(AddChildSectionMenuItem(Of VariableSection))).Select(Function(item) item).FirstOrDefault()
        If addGroups IsNot Nothing Then
            contextMenu.Children.Remove(addGroups)
            ' With the path below this gives
            ' "Modes.ProfileEditorMode.ProfileSections.ByType.VariableGroupSection.AddVariableSectionMenuItem".
            Dim resourceKey As String = String.Format("{0}.Add{1}MenuItem", LocalizationPathForContextMenu, GetType(VariableSection).Name)
            contextMenu.Children.Add(New AddVariableMenuItem(contextMenu, resourceKey))
        End If
        ' These four items are added on every call, after any replacement, so they come at the end
        ' of the menu.
        contextMenu.Children.Add(New AddToClassificationContextMenu(contextMenu))
        contextMenu.Children.Add(New RemoveFromClassificationContextMenu(contextMenu))
        contextMenu.Children.Add(New AddToUserInterfaceContextMenu(contextMenu))
        contextMenu.Children.Add(New ImportCustomPropertyFileMenuItem(contextMenu))
        Return contextMenu
    End Function
#End Region

#Region " Protected Interface "
    ''' <summary>
    ''' Prefix for the context-menu resource keys built from it in InternalCreateContextMenu.
    ''' </summary>
    Protected Friend Overrides ReadOnly Property LocalizationPathForContextMenu As String
        Get
            Return "Modes.ProfileEditorMode.ProfileSections.ByType.VariableGroupSection"
        End Get
    End Property
#End Region

#Region " Private Interface "
#End Region

End Class
