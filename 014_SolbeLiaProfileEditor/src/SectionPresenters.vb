' Presenters for the feature-related profile sections. Each one wraps its section, sets the tree
' header, supplies an editor and may add feature entries to the context menu. Validation follows
' one shared pattern: it walks the FeatureSection children depth-first and adds a warning where a
' node was not rebuilt correctly, without descending further there. An error is added when the
' section itself was not rebuilt. Suppressed sections skip these checks. FeaturesSectionPresenter,
' the container of features, always walks its children and never checks itself, and its menu swaps
' the generic add-feature entries for browsing a file or picking a built-in feature.
Imports System.Reflection
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Shows a feature step that creates a section of another type inside a target, with a header
''' derived from the section being created.
''' </summary>
Public Class CreateSectionFeatureSectionPresenter
    Inherits ProfileSectionPresenter(Of CreateSectionFeatureSection)
    Public Sub New(ByVal serviceContainer As IServiceContainer, ByVal section As CreateSectionFeatureSection)
        MyBase.New(serviceContainer, section)
        ' Called here so the header describes the created section as soon as the presenter exists.
        UpdateHeader()
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim result = MyBase.DoValidate()

        ' For a suppressed section, only the base result is returned.
        If Me.Visibility = ProfileSectionVisibility.Suppressed Then
            Return result
        End If

        ' The lambda calls itself through its own variable. This works because the closure reads
        ' the variable when it runs, which is after the assignment. Example: children A (correct,
        ' with a correct child) and B (not rebuilt, with a broken child C) give one warning, for
        ' B, and C is never visited.
        Dim recursiveValidate As Action(Of FeatureSection) =
                Sub(f)
                    If Not f.IsRebuiltCorrectly Then
                        result.TryAddWarning(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
                    Else
                        ' Each child must convert to FeatureSection, or the For Each conversion
                        ' throws InvalidCastException.
                        For Each child As FeatureSection In f.Children
                            recursiveValidate(child)
                        Next
                    End If
                End Sub

        For Each child As FeatureSection In Me.Section.Children
            recursiveValidate(child)
        Next

        ' The section's own failure is reported as an error, while broken descendants only add
        ' warnings.
        If Not Me.Section.IsRebuiltCorrectly Then
            result.TryAddError(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
        End If
        Return result
    End Function

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()
        ' Adds saving this feature to a file after the base menu entries.
        menu.Children.Add(New SaveFeatureAsMenuItem(menu, Me))
        Return menu
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New CreateSectionFeatureEditorPresenter(Me, editorClosed)
    End Function

    Friend Overrides Sub UpdateHeader()

        Dim createdSection = Me.Section.Section

        If createdSection Is Nothing Then
            Me.Header = "Create unknown section"
        Else
            ' Reflection looks for a public instance Name property and falls back to Header. The
            ' result is used only by the Case Else branch.
            Dim pp = createdSection.GetType().GetProperty("Name", BindingFlags.Public Or BindingFlags.Instance)
            If pp Is Nothing Then pp = createdSection.GetType().GetProperty("Header", BindingFlags.Public Or BindingFlags.Instance)
            ' A missing target shows as "?" in every header below.
            Dim targetName = If(Me.Section.Target Is Nothing, "?", Me.Section.Target.DisplayName)
            Dim sectionName = Me.Section.SectionTypeName
            ' The branch is chosen by the SectionTypeName string, not by the runtime type, so each
            ' CType throws InvalidCastException if the two disagree. IconResourceKey always
            ' receives a Type, or Nothing in the last branch.
            Select Case sectionName
                Case "VariableValidationSection"
                    Dim s = CType(createdSection, ClassificationVariableValidationSection)
                    Me.IconResourceKey = s.GetType()
                    Me.Header = $"Create Variable Validation {s.DisplayName} into {targetName}"
                Case "VariableTargetSection"
                    Dim s = CType(createdSection, VariableTargetSection)
                    Me.IconResourceKey = s.GetType()
                    Me.Header = $"Create Variable Target {s.DisplayName} into {targetName}"
                Case "VariableSection"
                    Dim s = CType(createdSection, VariableSection)
                    ' For variables, the icon key is the runtime type of the variable's Type
                    ' value, so the icon follows the variable's kind rather than the section type.
                    Me.IconResourceKey = s.Type.GetType()
                    Me.Header = $"Create variable {s.Name} into {targetName}"
                Case "VariableInputSection"
                    Dim s = CType(createdSection, VariableInputSection)
                    Dim v = s.Variable
                    If v Is Nothing Then
                        Me.IconResourceKey = Me.GetType()
                        Me.Header = $"Create UI element {s.Id} into {targetName}"
                    Else
                        Me.IconResourceKey = v.Type.GetType()
                        Me.Header = $"Create UI element for {v.Name} into {targetName}"
                    End If
                Case "ClassificationVariableSection"
                    Dim v = CType(createdSection, ClassificationVariableSection).Variable
                    If v Is Nothing Then
                        Me.IconResourceKey = Me.GetType()
                        ' With no variable, the header is the literal "Add ? to ?".
                        Me.Header = $"Add {"?"} to {"?"}"
                    Else
                        ' The classification is looked up among the created section's parents. If
                        ' there is none, the header ends in "?" and the icon key is left as it
                        ' was.
                        Dim cls = createdSection.FindParent(Of ClassificationSectionBase)()
                        If cls Is Nothing Then
                            Me.Header = $"Add {v.Name} to {"?"}"
                        Else
                            Me.IconResourceKey = v.Type.GetType()
                            Me.Header = $"Add {v.Name} to {cls.DisplayName}"
                        End If
                    End If
                Case Else
                    ' The type name is ProfileSection's namespace plus SectionTypeName, looked up
                    ' in that same assembly, so "Foo" becomes "<namespace>.Foo". Assembly.GetType
                    ' returns Nothing when no such type exists, which leaves the icon key Nothing.
                    Dim name = String.Format("{0}.{1}", GetType(ProfileSection).Namespace, Me.Section.SectionTypeName)
                    Me.IconResourceKey = GetType(ProfileSection).Assembly.GetType(name)
                    If pp Is Nothing Then
                        Me.Header = $"Create {Me.Section.SectionTypeName} {createdSection.DisplayName} into {targetName}"
                    Else
                        ' The property value goes through CStr. An empty or Nothing value falls
                        ' back to DisplayName, so the header never shows a blank name.
                        Dim g = Function() As String
                                    Dim value = CStr(pp.GetValue(createdSection))
                                    Return If(String.IsNullOrEmpty(value), createdSection.DisplayName, value)
                                End Function

                        Me.Header = $"Create {Me.Section.SectionTypeName} {g()} into {targetName}"
                    End If
            End Select


        End If
    End Sub

End Class

''' <summary>
''' Shows a feature that refers to a .cwfx file. Its header is the section's Name, as set by
''' BrowseForFeatureMenuItem.
''' </summary>
Public Class FileBasedFeatureSectionPresenter
    Inherits ProfileSectionPresenter(Of FileBasedFeatureSection)

    Public Sub New(ByVal serviceContainer As IServiceContainer, ByVal section As FileBasedFeatureSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        Me.Header = Me.Section.Name
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim result = MyBase.DoValidate()

        ' Validation uses the same rules as CreateSectionFeatureSectionPresenter: the suppressed
        ' check, warnings for broken descendants, and an error when this section is broken.
        If Me.Visibility = ProfileSectionVisibility.Suppressed Then
            Return result
        End If

        Dim recursiveValidate As Action(Of FeatureSection) =
                Sub(f)
                    If Not f.IsRebuiltCorrectly Then
                        result.TryAddWarning(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
                    Else
                        For Each child As FeatureSection In f.Children
                            recursiveValidate(child)
                        Next
                    End If
                End Sub

        For Each child As FeatureSection In Me.Section.Children
            recursiveValidate(child)
        Next

        If Not Me.Section.IsRebuiltCorrectly Then
            result.TryAddError(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
        End If
        Return result
    End Function

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()
        ' Adds exploding the feature and saving it under a new file, in that order, after the base
        ' entries.
        menu.Children.Add(New ExplodeFeatureMenuItem(menu, Me))
        menu.Children.Add(New SaveFeatureAsMenuItem(menu, Me))
        Return menu
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New FileBasedFeatureEditorPresenter(Me, editorClosed)
    End Function

End Class

''' <summary>
''' Shows an activity-argument step of a feature. Its header is the section's Name, and its editor
''' is SetActivityArgumentFeatureSectionEditorPresenter.
''' </summary>
Public Class SetActivityArgumentFeatureSectionPresenter
    Inherits ProfileSectionPresenter(Of ActivityArgumentSection)

    Public Sub New(ByVal serviceContainer As IServiceContainer, ByVal section As ActivityArgumentSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        Me.Header = Me.Section.Name
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim result = MyBase.DoValidate()

        If Me.Visibility = ProfileSectionVisibility.Suppressed Then
            Return result
        End If

        Dim recursiveValidate As Action(Of FeatureSection) =
                Sub(f)
                    If Not f.IsRebuiltCorrectly Then
                        result.TryAddWarning(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
                    Else
                        For Each child As FeatureSection In f.Children
                            recursiveValidate(child)
                        Next
                    End If
                End Sub

        ' As in the other presenters, every child must be a FeatureSection for the walk to
        ' succeed.
        For Each child As FeatureSection In Me.Section.Children
            recursiveValidate(child)
        Next

        If Not Me.Section.IsRebuiltCorrectly Then
            result.TryAddError(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
        End If
        Return result
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New SetActivityArgumentFeatureSectionEditorPresenter(Me, editorClosed)
    End Function

End Class

''' <summary>
''' Shows a feature setting. Its header is the section's Name, and its validation matches the other
''' feature presenters.
''' </summary>
Public Class FeatureSettingSectionPresenter
    Inherits ProfileSectionPresenter(Of FeatureSettingSection)

    Public Sub New(ByVal serviceContainer As IServiceContainer, ByVal section As FeatureSettingSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Friend Overrides Sub UpdateHeader()
        Me.Header = Me.Section.Name
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        Dim result = MyBase.DoValidate()

        If Me.Visibility = ProfileSectionVisibility.Suppressed Then
            Return result
        End If

        Dim recursiveValidate As Action(Of FeatureSection) =
                Sub(f)
                    If Not f.IsRebuiltCorrectly Then
                        result.TryAddWarning(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
                    Else
                        For Each child As FeatureSection In f.Children
                            recursiveValidate(child)
                        Next
                    End If
                End Sub

        For Each child As FeatureSection In Me.Section.Children
            recursiveValidate(child)
        Next

        If Not Me.Section.IsRebuiltCorrectly Then
            result.TryAddError(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
        End If
        Return result
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New FeatureSettingEditorPresenter(Me, editorClosed)
    End Function

End Class


''' <summary>
''' Presenter for the container that holds the profile's features.
''' </summary>
Public Class FeaturesSectionPresenter
    Inherits ProfileSectionPresenter(Of FeaturesSection)

    Public Sub New(ByVal serviceContainer As IServiceContainer, ByVal section As FeaturesSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Protected Overrides Function DoValidate() As ValidationResultPresenter
        ' This validation never looks at Visibility or at the section's own IsRebuiltCorrectly, so
        ' it reports only warnings from descendants.
        Dim result = MyBase.DoValidate()

        Dim recursiveValidate As Action(Of FeatureSection) =
                Sub(f)
                    If Not f.IsRebuiltCorrectly Then
                        result.TryAddWarning(New ChildSectionHasErrorsWarning(Me.ServiceContainer))
                    Else
                        For Each child As FeatureSection In f.Children
                            recursiveValidate(child)
                        Next
                    End If
                End Sub

        For Each child As FeatureSection In Me.Section.Children
            recursiveValidate(child)
        Next

        Return result


    End Function

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.InternalCreateContextMenu()

        ' ToList iterates over a copy, so removing items from menu.Children inside the loop does
        ' not alter the sequence being enumerated.
        menu.Children.ToList.ForEach(Sub(p)
                                         ' The generic add-child entries for built-in and
                                         ' file-based features are removed. The entries added
                                         ' below replace them, picking a file from disk or from
                                         ' the built-in Features folder.
                                         If TypeOf (p) Is AddChildSectionMenuItem(Of ObveVik.BuiltinFeatureSection) Then
                                             menu.Children.Remove(p)
                                         End If
                                         If TypeOf (p) Is AddChildSectionMenuItem(Of ObveVik.FileBasedFeatureSection) Then
                                             menu.Children.Remove(p)
                                         End If
                                     End Sub)
        menu.Children.Add(New BrowseForFeatureMenuItem(menu, Me))
        ' BuiltinFeaturesMenuItem scans the Features folder in its constructor, so the disk is
        ' read each time this menu is built.
        menu.Children.Add(New BuiltinFeaturesMenuItem(menu))
        menu.Children.Add(New MoveToNewFolderMenuItem(menu, Me))

        Return menu
    End Function

End Class
