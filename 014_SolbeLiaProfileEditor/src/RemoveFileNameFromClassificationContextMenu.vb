' Lists the document classifications whose file-name or directory-name reference equals the
' presented section's Id, and clears that reference when an item is chosen. The menu builds the
' list when constructed and again on Update, and is enabled only when a match exists. Each item
' indents its header by nesting depth and shows the currently assigned definition's name.
' Executing an item sets FileNameDefinitionRef or DirectoryNameDefinitionRef to an empty string,
' chosen by the section type.
Imports SolbeLia.Library


''' <summary>
''' Removal counterpart to AddFileNameToClassificationContextMenu, with the same build-and-rebuild
''' cycle.
''' </summary>
Public Class RemoveFileNameFromClassificationContextMenu
    Inherits ProfileSectionContextMenuItem

    Friend Sub New(parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.FileNameDefinitionSection.RemoveFileNameFromClassificationMenuItem")
        CreateChildren()
        If Children.Count > 0 Then
            CanExecute = True
        Else
            CanExecute = False
        End If
    End Sub

    Private Sub CreateChildren()
        ' When RootSection returns Nothing no items are added, so the menu stays disabled.
        Dim root = SectionPresenter.Section.RootSection
        If root IsNot Nothing Then
            Dim id = SectionPresenter.Section.Id
            Dim allChildren = root.Classifications.FindChildren(Of SolbeLia.ObveVik.DocumentClassificationSection)()
            ' A section of neither type skips both filters, and every classification found is then
            ' listed.
            If TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.FileNameDefinitionSection Then
                ' Matches by string equality between the classification's reference and the
                ' section's Id; the query runs when the loop below enumerates it.
                allChildren = From s In allChildren Where s.FileNameDefinitionRef = id
            ElseIf TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.DirectoryNameDefinitionSection Then
                allChildren = From s In allChildren Where s.DirectoryNameDefinitionRef = id
            End If
            For Each child In allChildren
                Children.Add(New RemoveFileNameFromClassificationContextMenuItem(Me, child))
            Next
        End If
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return SectionPresenter.Section.GetType()
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the items so that classifications whose reference changed since the last build are
    ''' added or dropped.
    ''' </summary>
    Public Overrides Sub Update()
        MyBase.Update()
        Children.Clear()
        CreateChildren()
        CanExecute = Children.Count > 0
    End Sub

End Class


Public Class RemoveFileNameFromClassificationContextMenuItem
    Inherits ProfileSectionContextMenuItem

    ''' <summary>
    ''' The classification whose reference this item clears; released in Dispose.
    ''' </summary>
    Private _classification As SolbeLia.ObveVik.DocumentClassificationSection

    Friend Sub New(parent As ProfileSectionContextMenuItem, classification As SolbeLia.ObveVik.DocumentClassificationSection)
        MyBase.New(parent, parent.SectionPresenter)
        CanExecute = True
        ' Indents by two spaces per ancestor below the ClassificationsSection container, for
        ' example 2 for a classification nested inside one other. The walk relies on a
        ' ClassificationsSection ancestor being present.
        Dim level = 0
        Dim s As SolbeLia.ObveVik.ProfileSection = classification
        Do Until TypeOf s.Parent Is SolbeLia.ObveVik.ClassificationsSection
            s = s.Parent
            level += 2
        Loop
        _classification = classification
        ' Resolved only for the header; when nothing resolves, the header omits the parenthesised
        ' name.
        Dim name As ObveVik.FileNameDefinitionSectionBase = Nothing
        If TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.FileNameDefinitionSection Then
            name = _classification.FileNameDefinition
        ElseIf TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.DirectoryNameDefinitionSection Then
            name = _classification.DirectoryNameDefinition
        End If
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
        If TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.FileNameDefinitionSection Then
            ' An empty reference makes the add menu's IsNullOrEmpty check pass again, so this
            ' classification can be reassigned from there.
            _classification.FileNameDefinitionRef = String.Empty
        ElseIf TypeOf SectionPresenter.Section Is SolbeLia.ObveVik.DirectoryNameDefinitionSection Then
            _classification.DirectoryNameDefinitionRef = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Drops the reference to the classification after the base class has disposed.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _classification = Nothing
    End Sub
End Class
