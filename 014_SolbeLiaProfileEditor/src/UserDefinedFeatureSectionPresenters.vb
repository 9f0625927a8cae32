' Context-menu commands for feature sections, each enabled on creation. They act on the section of
' the presenter their parent menu belongs to, reached through the inherited SectionPresenter
' rather than the sectionPresenter argument. The commands export a user-defined feature to a .cwfx
' file chosen in a save dialog, and explode an external feature and queue a rebuild. They also
' move variable-creating features under the feature that created the variable, move immediate
' child features into a newly created folder feature, and make a feature the mode's current
' target.
Imports System
Imports System.Linq
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Xml

Public Class SaveFeatureAsMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem, sectionPresenter As ProfileSectionPresenter)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.SaveFeatureAsMenuItem")
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' Save dialog command with an empty title argument, a .cwfx-only filter and False as the
        ' last argument.
        Dim saveAsCommand = New SaveFileAsCommand(Me.ServiceContainer, String.Empty,
                                                  "ObveVik Feature Fles (*.cwfx)|*.cwfx",
                                                  False)
        ' Starts in the profile's directory, or in the Personal folder when the profile has no
        ' directory name.
        Dim directory = Me.SectionPresenter.Section.RootSection.Profile.DirectoryName
        If (String.IsNullOrEmpty(directory)) Then
            directory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End If
        ' Suggested name is the feature's Name plus the extension, e.g. "Doors" gives
        ' "Doors.cwfx". DirectCast means the section must be a UserDefinedFeatureSection.
        Dim filename = $"{DirectCast(Me.SectionPresenter.Section, UserDefinedFeatureSection).Name}.cwfx"

        saveAsCommand.InitialDirectory = directory
        saveAsCommand.SelectedFileName = filename

        ' The handler is attached before Execute, so it receives the dialog result. Export happens
        ' only on OK, using the file name the user finally picked.
        AddHandler saveAsCommand.Executed, Sub(sender As Object, e As EventArgs)
                                               If (DirectCast(e, DialogResultEventArgs).Result = System.Windows.Forms.DialogResult.OK) Then
                                                   Dim userDefinedFeature = DirectCast(Me.SectionPresenter.Section, UserDefinedFeatureSection)
                                                   userDefinedFeature.ExportAs(saveAsCommand.SelectedFileName)
                                               End If

                                           End Sub
        saveAsCommand.Execute(Nothing)
    End Sub

End Class

Public Class ExplodeFeatureMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem, sectionPresenter As ProfileSectionPresenter)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.ExplodeFeatureMenuItem")
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' TryCast means any other section type makes this a no-op.
        Dim feature = TryCast(Me.SectionPresenter.Section, ExternalFeatureSection)

        If (feature IsNot Nothing) Then
            ' The editor is requested for the parent before Explode runs on the feature.
            Me.ProfileEditorModePresenter.RequestEditorForExistingSection(feature.Parent, False)
            feature.Explode()
            ' The rebuild is queued on the application as a named task taking a token, instead of
            ' running inline.
            Me.ProfileEditorModePresenter.Mode.Application.EnqueueTask(Sub(token) Me.ProfileEditorModePresenter.Rebuild(token, True),
                                                                      "Rebuild features", Nothing, Nothing, False, False)
        End If

    End Sub
End Class


Public Class CleanUpMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem, sectionPresenter As ProfileSectionPresenter)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.CleanUpMenuItem")
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim feature = DirectCast(Me.SectionPresenter.Section, UserDefinedFeatureSection)
        ' Keeps only the create-section features whose SectionType is
        ' ClassificationVariableSection or VariableInputSection; ToArray fixes the list before any
        ' move changes the tree.
        Dim createSectionFeatures() = feature.FindChildren(Of CreateSectionFeatureSection)(Nothing).Where(Function(s) s.SectionType Is GetType(ClassificationVariableSection) Or s.SectionType Is GetType(VariableInputSection)).ToArray()

        ' Moves a create-section feature under the user-defined feature that created the given
        ' section. The move happens only when that creator's parent is a UserDefinedFeatureSection
        ' that is not inside an ExternalFeatureSection.
        Dim MoveSectionFeature = Sub(which As CreateSectionFeatureSection, where As UserDefinedProfileSection)
                                     Dim newParent = TryCast(where.CreatedByFeature?.Parent, UserDefinedFeatureSection)
                                     If (newParent IsNot Nothing AndAlso newParent.FindParent(Of ExternalFeatureSection)() Is Nothing) Then

                                         Dim whichPresenter = Me.SectionPresenter.RootSectionPresenter.FindPresenter(which)
                                         Dim newParentPresenter = Me.SectionPresenter.RootSectionPresenter.FindPresenter(newParent)
                                         whichPresenter.MoveTo(newParentPresenter)
                                     End If

                                 End Sub
        For Each createSectionFeature In createSectionFeatures
            ' Skips features whose created section is missing or was not created by a feature.
            If (createSectionFeature.Section Is Nothing OrElse createSectionFeature.Section.CreatedByFeature Is Nothing) Then
                Continue For
            End If

            ' Picks the Variable of either section kind. A created section with no variable is
            ' skipped.
            Dim variable As VariableSection = Nothing
            If (TypeOf createSectionFeature.Section Is ClassificationVariableSection) Then
                variable = TryCast(createSectionFeature.Section, ClassificationVariableSection).Variable
            ElseIf (TypeOf createSectionFeature.Section Is VariableInputSection) Then
                variable = TryCast(createSectionFeature.Section, VariableInputSection).Variable
            End If
            If (variable Is Nothing) Then
                Continue For
            End If


            ' The feature that created the variable's section becomes the new home. For example, a
            ' classification-variable feature whose variable was created under folder F is moved
            ' into F.
            MoveSectionFeature(createSectionFeature, variable)

        Next
    End Sub


End Class

Public Class MoveToNewFolderMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem, sectionPresenter As ProfileSectionPresenter)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.MoveToNewFolderMenuItem")
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim feature = Me.SectionPresenter.Section
        ' The immediate child features are captured before the folder is added, so the new folder
        ' is not moved into itself.
        Dim childFeatures = feature.FindImmediateChildren(Of FeatureSection)(Nothing).ToArray()
        Dim newFolder = feature.AddChild(Of UserDefinedFeatureSection)(Nothing, Nothing, Nothing)
        ' The folder is named from the current time and the current Windows user name.
        newFolder.Name = $"Features moved {DateTime.Now} by {Environment.UserName}"
        ' Once read, the node's children have no node for the new folder until it is added.
        Me.SectionPresenter.AddMissingChildren()
        Dim newFolderPresenter = Me.SectionPresenter.RootSectionPresenter.FindPresenter(newFolder)
        ' Refreshes the folder's header so it shows the Name set above rather than its earlier
        ' value.
        newFolderPresenter.UpdateHeader()
        For Each child In childFeatures
            Dim childPresenter = Me.SectionPresenter.RootSectionPresenter.FindPresenter(child)
            ' Each captured child moves into the folder through its presenter, in the order
            ' FindImmediateChildren returned them.
            childPresenter.MoveTo(newFolderPresenter)
        Next

    End Sub
End Class

Public Class SetAsCurrentTargetMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem, sectionPresenter As ProfileSectionPresenter)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.SetAsCurrentTargetMenuItem")
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' The DirectCast makes execution fail for sections that are not UserDefinedFeatureSection,
        ' before the target is changed.
        Dim feature = DirectCast(Me.SectionPresenter.Section, UserDefinedFeatureSection)
        Dim oldTargetRefId = Me.ProfileEditorModePresenter.Mode.TargetFeatureRef
        ' Same sequence as the double-click: store the new Id, refresh the old target's presenter
        ' if there is one, then refresh this one.
        Me.ProfileEditorModePresenter.Mode.TargetFeatureRef = Me.SectionPresenter.Section.Id

        If (Not String.IsNullOrEmpty(oldTargetRefId)) Then
            Dim previousTarget = Me.ProfileEditorModePresenter.Mode.Profile.Root.FindChild(oldTargetRefId, False)
            Dim previousTargetPresenter = Me.ProfileEditorModePresenter.Root.FindPresenter(previousTarget)
            previousTargetPresenter?.RaiseEvents()
        End If

        Me.SectionPresenter.RaiseEvents()

    End Sub
End Class
