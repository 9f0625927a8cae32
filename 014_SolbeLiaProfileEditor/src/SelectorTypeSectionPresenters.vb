' Presenters for the selector type tree. The menu of SelectorTypesSection creates
' SelectorTypeSection children, and each of those can gain SelectorDimensionSection and
' SelectorTextSection children; SelectorTypeListsSection likewise creates SelectorTypeListSection
' children. The two container presenters only add a creation item to the base menu. The other
' presenters add a delete entry and return their own editor presenter. Dimension and text headers
' come from UpdateHeader, which falls back to the section name, while type and type-list headers
' are copied from the name once, in the constructor.
Imports SolbeLia.ObveVik

Public Class SelectorDimensionSectionPresenter
    Inherits ProfileSectionPresenter(Of SelectorDimensionSection)

    Sub New(parent As ProfileSectionPresenter, section As SelectorDimensionSection)
        MyBase.New(parent, section)
        ' The header is computed at construction and changes afterwards only when UpdateHeader is
        ' called again.
        UpdateHeader()
    End Sub

    ''' <summary>
    ''' Shows the linked variable's name: a dimension bound to a variable named Region shows Region.
    ''' With no variable, the header falls back to the section's own name.
    ''' </summary>
    Public Sub UpdateHeader()
        Dim variableSection = Section.Variable
        If variableSection Is Nothing Then
            Header = Section.Name
        Else
            Header = variableSection.Name
        End If
    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New DeleteSectionContextMenuItem(menu))
        Return menu
    End Function

    ''' <summary>
    ''' hideAdvancedSettings is not used; the dimension editor is always returned.
    ''' </summary>
    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As SolbeLia.ProfileEditor.EditorPresenter
        Return New SelectorDimensionEditorPresenter(Me, editorClosed)
    End Function

End Class

Public Class SelectorTextSectionPresenter
    Inherits ProfileSectionPresenter(Of SelectorTextSection)

    Sub New(parent As ProfileSectionPresenter, section As SelectorTextSection)
        MyBase.New(parent, section)
        UpdateHeader()
    End Sub

    Public Sub UpdateHeader()
        ' A value that is empty or only whitespace counts as missing, so the header falls back to
        ' the section name. Otherwise the raw value is shown: "  " gives the name, while "A1"
        ' gives A1.
        If String.IsNullOrWhiteSpace(Section.Value) Then
            Header = Section.Name
        Else
            Header = Section.Value
        End If
    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New DeleteSectionContextMenuItem(menu))
        Return menu
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As SolbeLia.ProfileEditor.EditorPresenter
        Return New SelectorTextEditorPresenter(Me, editorClosed)
    End Function

End Class

Public Class SelectorTypeListSectionPresenter
    Inherits ProfileSectionPresenter(Of SelectorTypeListSection)

    Sub New(parent As ProfileSectionPresenter, section As SelectorTypeListSection)
        MyBase.New(parent, section)
        ' Header is copied from the name only here, so this class does not reflect a later rename.
        Header = section.Name
    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New DeleteSectionContextMenuItem(menu))
        Return menu
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As SolbeLia.ProfileEditor.EditorPresenter
        Return New SelectorTypeListEditorPresenter(Me, editorClosed)
    End Function


End Class

Public Class SelectorTypeListsSectionPresenter
    Inherits ProfileSectionPresenter(Of SelectorTypeListsSection)

    Sub New(parent As ProfileSectionPresenter, section As SelectorTypeListsSection)
        MyBase.New(parent, section)
    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        ' Only a creation item is appended here; no DeleteSectionContextMenuItem is added, unlike
        ' the list entries.
        menu.Children.Add(New AddChildSectionMenuItem(Of SelectorTypeListSection)(menu, $"{LocalizationPath}.AddSelectorTypeListMenuItem"))
        Return menu
    End Function

End Class

Public Class SelectorTypeSectionPresenter
    Inherits ProfileSectionPresenter(Of SelectorTypeSection)

    Sub New(parent As ProfileSectionPresenter, section As SelectorTypeSection)
        MyBase.New(parent, section)
        Header = section.Name
    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        ' The two creation items, for dimension and text children, come before the delete entry in
        ' menu order.
        menu.Children.Add(New AddChildSectionMenuItem(Of SelectorDimensionSection)(menu, $"{LocalizationPath}.AddSelectorDimensionMenuItem"))
        menu.Children.Add(New AddChildSectionMenuItem(Of SelectorTextSection)(menu, $"{LocalizationPath}.AddSelectorTextMenuItem"))
        menu.Children.Add(New DeleteSectionContextMenuItem(menu))
        Return menu
    End Function

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As SolbeLia.ProfileEditor.EditorPresenter
        Return New SelectorTypeEditorPresenter(Me, editorClosed)
    End Function

End Class

Public Class SelectorTypesSectionPresenter
    Inherits ProfileSectionPresenter(Of SelectorTypesSection)

    Sub New(parent As ProfileSectionPresenter, section As SelectorTypesSection)
        MyBase.New(parent, section)
    End Sub

    Friend Overrides Function CreateContextMenu() As ProfileSectionContextMenuItem
        Dim menu = MyBase.CreateContextMenu()
        menu.Children.Add(New AddChildSectionMenuItem(Of SelectorTypeSection)(menu, $"{LocalizationPath}.AddSelectorTypeMenuItem"))
        Return menu
    End Function

End Class
