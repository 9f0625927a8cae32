''' <summary>
''' Builds a submenu on a file-name or directory-name definition section that lists the
''' DocumentClassificationSections found under the profile root's Classifications, and assigns the
''' section to the chosen classification. The menu creates one item per classification when
''' constructed and again on Update, and is enabled only when at least one item exists. Each item
''' indents its header by nesting depth and shows any definition already assigned. An item is
''' enabled only while the matching reference is empty. Executing an item sets FileNameDefinition or
''' DirectoryNameDefinition, chosen by the presented section's type.
''' </summary>
Public Class AddFileNameToClassificationContextMenu
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FileNameDefinitionSection.AddFileNameToClassificationMenuItem")
        CreateChildren()
        If Children.Count > 0 Then
            CanExecute = True
        Else
            CanExecute = False
        End If
    End Sub

    Private Sub CreateChildren()
        ' When RootSection returns Nothing no items are added, so the menu ends up disabled.
        Dim root = SectionPresenter.Section.RootSection()
        If root IsNot Nothing Then
            For Each child In root.Classifications.FindChildren(Of SolbeLia.ObveVik.DocumentClassificationSection)()
                Children.Add(New AddFileNameToClassificationContextMenuItem(Me, child))
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return SectionPresenter.Section.GetType()
        End Get
    End Property

    ''' <summary>
    ''' Discards and rebuilds the items so the list and the enabled state follow classifications
    ''' added, removed or assigned since the last build.
    ''' </summary>
    Public Overrides Sub Update()
        MyBase.Update()
        Children.Clear()
        CreateChildren()
        CanExecute = Children.Count > 0
    End Sub

End Class


Public Class AddFileNameToClassificationContextMenuItem
    Inherits ProfileSectionContextMenuItem

    Private _classification As SolbeLia.ObveVik.ClassificationSectionBase

    Friend Sub New(parent As ProfileSectionContextMenuItem, classification As SolbeLia.ObveVik.ClassificationSectionBase)
        MyBase.New(parent, parent.SectionPresenter)
        ' Adds two spaces per ancestor between the classification and its ClassificationsSection
        ' container. A direct child gets 0, and a classification nested inside one other gets 2.
        ' The walk relies on a ClassificationsSection ancestor being present.
        Dim level = 0
        Dim s As SolbeLia.ObveVik.ProfileSection = classification
        Do Until TypeOf s.Parent Is SolbeLia.ObveVik.ClassificationsSection
            s = s.Parent
            level += 2
        Loop
        _classification = classification
        Dim name As ObveVik.FileNameDefinitionSectionBase = Nothing
        If TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.FileNameDefinitionSection Then
            name = _classification.FileNameDefinition
            ' The item is enabled only when no file name reference is set yet, so an existing
            ' assignment is not overwritten from this menu.
            CanExecute = String.IsNullOrEmpty(_classification.FileNameDefinitionRef)
        ElseIf TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.DirectoryNameDefinitionSection Then
            name = _classification.DirectoryNameDefinition
            CanExecute = String.IsNullOrEmpty(_classification.DirectoryNameDefinitionRef)
        End If
        ' Name stays Nothing when nothing is assigned or the section is of neither type, and the
        ' header then has no parenthesised part.
        If name Is Nothing Then
            Header = $"{New String(" "c, level)}{ classification.FullDisplayName }"
        Else
            Header = $"{New String(" "c, level)}{ classification.FullDisplayName } ({ name.DisplayName })"
        End If
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return SectionPresenter.Section.GetType
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' Picks the property with the same type test as the constructor, so the item writes to the
        ' reference that its enabled state checked.
        If TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.FileNameDefinitionSection Then
            _classification.FileNameDefinition = DirectCast(SectionPresenter.Section, SolbeLia.ObveVik.FileNameDefinitionSection)
        ElseIf TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.DirectoryNameDefinitionSection Then
            _classification.DirectoryNameDefinition = DirectCast(SectionPresenter.Section, SolbeLia.ObveVik.DirectoryNameDefinitionSection)
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _classification = Nothing
    End Sub
End Class
