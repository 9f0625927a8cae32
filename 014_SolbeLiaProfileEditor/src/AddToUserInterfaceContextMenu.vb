''' <summary>
''' Offers a submenu on variable group and variable sections that places the section into a user
''' interface of the profile. For a group, the targets are the root's UserInterfaceSections, or its
''' PropertiesModeSections when no user interface exists. For a single variable, the targets are the
''' existing GroupBoxSections followed by the user interfaces, with the same fallbacks when no group
''' box exists. Each item keeps its target; on execute it creates any missing user interface and
''' group box and then adds VariableInputSections bound to the variables. Update rebuilds the
''' targets and enables the menu only when some exist.
''' </summary>
Public Class AddToUserInterfaceContextMenu
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.VariablesSection.AddToUserInterfaceContextMenu")
        CreateChildren()
        If Children.Count > 0 Then
            CanExecute = True
        Else
            CanExecute = False
        End If
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return GetType(SolbeLia.ObveVik.UserInterfaceSection)
        End Get
    End Property

    ''' <summary>
    ''' Sections of any other type get no items, which leaves the menu disabled.
    ''' </summary>
    Private Sub CreateChildren()
        If TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.VariableGroupSection Then
            ' With no user interface yet, the properties modes are offered instead, and DoExecute
            ' creates the user interface inside the chosen mode.
            If SectionPresenter.Section.Root.FindChildren(Of SolbeLia.ObveVik.UserInterfaceSection)().Count() = 0 Then
                For Each callout In SectionPresenter.Section.Root.FindChildren(Of SolbeLia.ObveVik.PropertiesModeSection)()
                    Children.Add(New AddToUserInterfaceContextMenuItem(Me, callout))
                Next
            Else
                For Each ui In SectionPresenter.Section.Root.FindChildren(Of SolbeLia.ObveVik.UserInterfaceSection)()
                    Children.Add(New AddToUserInterfaceContextMenuItem(Me, ui))
                Next
            End If
        ElseIf TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.VariableSection Then

            ' Example: with 2 group boxes and 1 user interface the menu lists 3 items, group boxes
            ' first. With no group box and no user interface it lists one item per properties
            ' mode.
            Dim groupBoxes = SectionPresenter.Section.Root.FindChildren(Of SolbeLia.ObveVik.GroupBoxSection)()
            Dim userInterfaces = SectionPresenter.Section.Root.FindChildren(Of SolbeLia.ObveVik.UserInterfaceSection)()

            If groupBoxes.Count() = 0 Then
                If userInterfaces.Count() = 0 Then
                    For Each callout In SectionPresenter.Section.Root.FindChildren(Of SolbeLia.ObveVik.PropertiesModeSection)()
                        Children.Add(New AddToUserInterfaceContextMenuItem(Me, callout))
                    Next
                Else
                    For Each ui In SectionPresenter.Section.Root.FindChildren(Of SolbeLia.ObveVik.UserInterfaceSection)()
                        Children.Add(New AddToUserInterfaceContextMenuItem(Me, ui))
                    Next
                End If
            Else
                For Each gb In groupBoxes
                    Children.Add(New AddToUserInterfaceContextMenuItem(Me, gb))
                Next

                If userInterfaces.Count() <> 0 Then
                    For Each ui In SectionPresenter.Section.Root.FindChildren(Of SolbeLia.ObveVik.UserInterfaceSection)()
                        Children.Add(New AddToUserInterfaceContextMenuItem(Me, ui))
                    Next
                End If
            End If

        End If
    End Sub


    Public Overrides Sub Update()
        MyBase.Update()
        Children.Clear()
        CreateChildren()
        CanExecute = Children.Count > 0
    End Sub

End Class


Public Class AddToUserInterfaceContextMenuItem
    Inherits ProfileSectionContextMenuItem

    ''' <summary>
    ''' Where the section is placed; DoExecute replaces it with the user interface or group box it
    ''' creates.
    ''' </summary>
    Private _target As SolbeLia.ObveVik.ProfileSection


    Friend Sub New(
        parent As ProfileSectionContextMenuItem,
        target As SolbeLia.ObveVik.ProfileSection)
        MyBase.New(parent, parent.SectionPresenter)
        CanExecute = True

        ' The header shows the target's display name, preceded by its parent's name for a user
        ' interface and by its grandparent's and parent's names for a group box; other target
        ' types get no header here.
        If TypeOf target Is SolbeLia.ObveVik.ModeSection Then
            Header = $"{target.DisplayName}"
        ElseIf TypeOf target Is SolbeLia.ObveVik.UserInterfaceSection Then
            Header = $"{target.Parent.DisplayName}/{target.DisplayName}"
        ElseIf TypeOf target Is SolbeLia.ObveVik.GroupBoxSection Then
            Header = $"{target.Parent.Parent.DisplayName}/{target.Parent.DisplayName}/{target.DisplayName}"
        End If
        _target = target
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return _target.GetType()
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' A properties mode first receives a new UserInterfaceSection in its UserInterfaces. For a
        ' single variable, a group box titled with the variable's parent's display name is also
        ' created, so the group-box branch below runs. A variable group continues into the
        ' user-interface branch.
        If TypeOf _target Is SolbeLia.ObveVik.PropertiesModeSection Then
            _target = DirectCast(_target, SolbeLia.ObveVik.PropertiesModeSection).UserInterfaces.AddChild(Of SolbeLia.ObveVik.UserInterfaceSection)()
            If TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.VariableSection Then
                Dim groupBox = _target.AddChild(Of SolbeLia.ObveVik.GroupBoxSection)()
                groupBox.Header = SectionPresenter.Section.Parent.DisplayName
                _target = groupBox
            End If
        End If

        If TypeOf _target Is SolbeLia.ObveVik.UserInterfaceSection Then
            Dim target = DirectCast(_target, SolbeLia.ObveVik.UserInterfaceSection)
            ' The cast chooses the path. A VariableGroupSection yields one new group box titled
            ' with the group's name, holding one input per variable that FindChildren returns. Any
            ' other section raises InvalidCastException and is handled as a single variable in a
            ' new group box headed "New group".
            Try
                Dim variableGroup = DirectCast(SectionPresenter.Section, SolbeLia.ObveVik.VariableGroupSection)
                Dim gb = target.AddChild(Of SolbeLia.ObveVik.GroupBoxSection)()
                gb.Header = variableGroup.DisplayName
                For Each variable In variableGroup.FindChildren(Of SolbeLia.ObveVik.VariableSection)()
                    gb.AddChild(Of SolbeLia.ObveVik.VariableInputSection)().Variable = variable
                Next
            Catch ex As InvalidCastException
                Dim variable = DirectCast(SectionPresenter.Section, SolbeLia.ObveVik.VariableSection)
                Dim item = target.AddChild(Of SolbeLia.ObveVik.GroupBoxSection)()
                item.Header = "New group"
                item.AddChild(Of SolbeLia.ObveVik.VariableInputSection)().Variable = variable
            End Try
        ElseIf TypeOf _target Is SolbeLia.ObveVik.GroupBoxSection Then
            ' Group boxes are offered only for VariableSection menus, either listed directly or
            ' created above, so this cast matches the section type. The new input is bound to that
            ' variable.
            Dim target = DirectCast(_target, SolbeLia.ObveVik.GroupBoxSection)
            Dim variable = DirectCast(SectionPresenter.Section, SolbeLia.ObveVik.VariableSection)
            Dim item = target.AddChild(Of SolbeLia.ObveVik.VariableInputSection)()
            item.Variable = variable
            Dim itemPresenter = SectionPresenter.RootSectionPresenter.FindPresenter(item)
        End If
    End Sub
End Class
