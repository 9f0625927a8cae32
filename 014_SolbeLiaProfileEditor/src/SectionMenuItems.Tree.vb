Imports SolbeLia.ObveVik

''' <summary>
''' Shows the help topic of the section.
''' </summary>
Public Class ShowHelpMenuItem
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ShowHelpMenuItem")
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Dim section = SectionPresenter.Section
        Call New ShowHelpTopicCommand(ServiceContainer, Function() section.GetHelpTopic(Nothing)).Execute(Nothing)
    End Sub
End Class

''' <summary>
''' Suppresses the feature, or takes its suppression off.
''' </summary>
Public Class SuppressFeatureMenuItem
    Inherits ProfileSectionContextMenuItem

    Private ReadOnly _suppress As Boolean

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        Me.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.SuppressFeatureMenuItem", True)
    End Sub

    Protected Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String, suppress As Boolean)
        MyBase.New(parent, localizationPath)
        _suppress = suppress
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        DirectCast(SectionPresenter.Section, FeatureSection).IsSuppressed = _suppress
        ProfileEditorModePresenter.Mode.Rebuild()
    End Sub
End Class

Public Class UnSuppressFeatureMenuItem
    Inherits SuppressFeatureMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FeatureSection.UnSuppressFeatureMenuItem", False)
    End Sub
End Class

''' <summary>
''' Shows the given section in the tree.
''' </summary>
Public Class GotoSectionMenuItem
    Inherits ProfileSectionContextMenuItem

    Private ReadOnly _target As ProfileSection

    Friend Sub New(parent As ProfileSectionContextMenuItem, target As ProfileSection)
        Me.New(parent, "Modes.ProfileEditorMode.ProfileSections.GotoSectionMenuItem", target)
    End Sub

    Protected Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String, target As ProfileSection)
        MyBase.New(parent, localizationPath)
        _target = target
        CanExecute = target IsNot Nothing
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ProfileEditorModePresenter.GotoSelectedProfileSection(_target)
    End Sub
End Class

''' <summary>
''' Shows the feature that made the section.
''' </summary>
Public Class GotoFeatureMenuItem
    Inherits GotoSectionMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.GotoFeatureMenuItem", parent.SectionPresenter.Section.CreatedByFeature)
    End Sub
End Class

''' <summary>
''' Expands, or collapses, the node and all nodes below it.
''' </summary>
Public Class ExpandChildrenMenuItem
    Inherits ProfileSectionContextMenuItem

    Private ReadOnly _expand As Boolean

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        Me.New(parent, "Modes.ProfileEditorMode.ProfileSections.ExpandChildrenMenuItem", True)
    End Sub

    Protected Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String, expand As Boolean)
        MyBase.New(parent, localizationPath)
        _expand = expand
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        SetExpanded(SectionPresenter)
    End Sub

    Private Sub SetExpanded(presenter As ProfileSectionPresenter)
        presenter.IsExpanded = _expand
        For Each child In presenter.Children
            SetExpanded(child)
        Next
    End Sub
End Class

Public Class CollapseChildrenMenuItem
    Inherits ExpandChildrenMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.CollapseChildrenMenuItem", False)
    End Sub
End Class

''' <summary>
''' Orders the child nodes by their headers, A to Z, or Z to A.
''' </summary>
Public Class SortChildSectionsAscendingContextMenuItem
    Inherits ProfileSectionContextMenuItem

    Private ReadOnly _descending As Boolean

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        Me.New(parent, "Modes.ProfileEditorMode.ProfileSections.SortChildSectionsAscendingContextMenuItem", False)
    End Sub

    Protected Sub New(parent As ProfileSectionContextMenuItem, localizationPath As String, descending As Boolean)
        MyBase.New(parent, localizationPath)
        _descending = descending
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Dim children = SectionPresenter.Children
        Dim sorted = If(_descending,
                        children.OrderByDescending(Function(c) c.Header, StringComparer.CurrentCultureIgnoreCase),
                        children.OrderBy(Function(c) c.Header, StringComparer.CurrentCultureIgnoreCase)).ToList()
        For i = 0 To sorted.Count - 1
            children.Move(children.IndexOf(sorted(i)), i)
        Next
    End Sub
End Class

Public Class SortChildSectionsDescendingContextMenuItem
    Inherits SortChildSectionsAscendingContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.SortChildSectionsDescendingContextMenuItem", True)
    End Sub
End Class
