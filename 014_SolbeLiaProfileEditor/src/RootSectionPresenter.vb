Imports SolbeLia.ObveVik

''' <summary>
''' The presenter of the profile's root section: the top of the tree.
''' </summary>
Public Class RootSectionPresenter
    Inherits ProfileSectionPresenter(Of RootSection)

    Public Sub New(modePresenter As ProfileEditorModePresenter, section As RootSection)
        MyBase.New(modePresenter, section)
    End Sub

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As RootSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public ReadOnly Property Profile As Profile
        Get
            Return Section.Profile
        End Get
    End Property

    Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
        Return New RootEditorPresenter(Me)
    End Function

    ''' <summary>
    ''' The presenter of a section in this tree, or Nothing; the nodes on the way are made as the
    ''' search goes down along the section's parents.
    ''' </summary>
    Public Function FindPresenter(section As ProfileSection) As ProfileSectionPresenter
        If section Is Nothing Then Return Nothing
        If section Is Me.Section Then Return Me
        Dim path = section.ParentsAndSelf().Reverse().ToList()
        Dim current As ProfileSectionPresenter = Me
        For Each part In path
            If part Is Me.Section Then Continue For
            Dim found = current.Children.FirstOrDefault(Function(p) p.Section Is part)
            If found Is Nothing Then
                ' Sections of another tab or a hidden level are searched below every child.
                For Each child In current.Children
                    Dim deeper = FindBelow(child, section)
                    If deeper IsNot Nothing Then Return deeper
                Next
                Return Nothing
            End If
            current = found
        Next
        Return If(current.Section Is section, current, Nothing)
    End Function

    Private Shared Function FindBelow(presenter As ProfileSectionPresenter, section As ProfileSection) As ProfileSectionPresenter
        If presenter.Section Is section Then Return presenter
        If Not presenter.Section.IsParentOf(section) Then Return Nothing
        For Each child In presenter.Children
            Dim found = FindBelow(child, section)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Headers and visibility of every node made so far are brought up to date, after sections
    ''' were added, moved or removed.
    ''' </summary>
    ''' <summary>
    ''' Validates the sections of the tree again.
    ''' </summary>
    Friend Sub BeginValidation()
        ProfileEditorModePresenter.RebuildAndEnqueueValidation()
    End Sub

    Friend Sub UpdateContextMenus()
        Dim update As Action(Of ProfileSectionPresenter) = Nothing
        update = Sub(p)
                     p.UpdateHeader()
                     p.UpdateVisibility()
                     p.AddMissingChildren()
                     For Each child In p.Children
                         update(child)
                     Next
                 End Sub
        update(Me)
    End Sub

End Class
