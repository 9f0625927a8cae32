' Presenters and context-menu items for the custom-action parts of a profile tree. A
' references-section presenter adds an "add custom action" submenu to its base context menu. That
' submenu lists one item for each CustomActionSection found under the root's CustomActions
' section. Choosing an item appends a CustomActionReferenceSection bound to that action, then
' rebuilds the editor mode. Reference presenters show a sentence-style header, the built-in and
' custom-actions containers are always hidden, and the global container is always visible.
Imports System
Imports System.Linq
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports VB = Microsoft.VisualBasic

#Region "Custom Action References Section"
Public Class AddCustomActionContextMenu
    Inherits ProfileSectionContextMenuItem

    ''' <summary>
    ''' Children are built at once, and the submenu is enabled only when the root's CustomActions
    ''' section has at least one child; with zero children it stays disabled.
    ''' </summary>
    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.CustomActionsSection.AddCustomActionMenuItem")
        CreateChildren()
        If (Me.SectionPresenter.Section.RootSection.CustomActions.Children.Count > 0) Then
            Me.CanExecute = True
        Else
            Me.CanExecute = False
        End If
    End Sub

    ''' <summary>
    ''' Adds one leaf item for each CustomActionSection returned by FindChildren. Each leaf keeps
    ''' its action and reuses this item's section presenter.
    ''' </summary>
    Private Sub CreateChildren()
        For Each child In Me.SectionPresenter.Section.RootSection.CustomActions.FindChildren(Of CustomActionSection)(Nothing)
            Me.Children.Add(New AddCustomActionMenuItem(Me, child))
        Next

    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return GetType(CustomActionSection)
        End Get
    End Property



    ''' <summary>
    ''' Clears the items before recreating them, so repeated updates don't pile up duplicates, and
    ''' the list picks up actions added or removed since construction.
    ''' </summary>
    Public Overrides Sub Update()
        MyBase.Update()
        Me.Children.Clear()
        CreateChildren()
        Me.CanExecute = (Me.SectionPresenter.Section.RootSection.CustomActions.Children.Count > 0)
    End Sub
End Class

''' <summary>
''' Leaf item bound to a single custom action; executing it adds a reference to that action under
''' the menu's section.
''' </summary>
Public Class AddCustomActionMenuItem
    Inherits ProfileSectionContextMenuItem

    ''' <summary>
    ''' Set once by the constructor; both Header and the icon key are read from it.
    ''' </summary>
    Private _customAction As CustomActionSection

    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem,
                   ByVal customAction As CustomActionSection)
        ' Passes the parent's section presenter, so DoExecute adds to the same section the parent
        ' menu was built for.
        MyBase.New(parent, parent.SectionPresenter)
        Me.CanExecute = True
        _customAction = customAction
        Me.Header = customAction.Name
    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            ' Uses the runtime type rather than a fixed type, so the icon follows the concrete
            ' action class.
            Return _customAction.GetType()
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' The new reference is appended as a child of the section this menu belongs to, and only
        ' afterwards is its action assigned.
        Dim newAction = Me.SectionPresenter.Section.AddChild(Of CustomActionReferenceSection)(Nothing, Nothing, Nothing)
        newAction.CustomAction = _customAction
        ' Rebuilds after the action is attached, so the rebuilt tree sees a reference that already
        ' points at its action.
        Me.ProfileEditorModePresenter.Mode.Rebuild()
    End Sub
End Class

Public Class CustomActionReferencesSectionPresenter
    Inherits ProfileSectionPresenter(Of CustomActionReferencesSectionBase)


    Public Sub New(modePresenter As ProfileEditorModePresenter, section As CustomActionReferencesSectionBase)
        MyBase.New(modePresenter, section)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, section As CustomActionReferencesSectionBase)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim toReturn = MyBase.InternalCreateContextMenu()
        ' Keeps every base menu entry and appends the add-action submenu after them.
        toReturn.Children.Add(New AddCustomActionContextMenu(toReturn))
        Return toReturn
    End Function

End Class

Public Class CustomActionReferenceSectionPresenter
    Inherits ProfileSectionPresenter(Of CustomActionReferenceSection)


    Public Sub New(modePresenter As ProfileEditorModePresenter, section As CustomActionReferenceSection)
        MyBase.New(modePresenter, section)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, section As CustomActionReferenceSection)
        MyBase.New(serviceContainer, section)
    End Sub

    ''' <summary>
    ''' Either part falls back to "(Unknown)" when missing. For example, action Name "Export" and
    ''' classification DisplayName "Walls" give "Run Export for classification Walls"; no action
    ''' gives "Run (Unknown) for classification Walls".
    ''' </summary>
    Friend Overrides Sub UpdateHeader()
        Dim actionName = "(Unknown)"
        If (MyBase.Section.CustomAction IsNot Nothing) Then
            actionName = MyBase.Section.CustomAction.Name
        End If
        Dim classificationName = "(Unknown)"
        If (MyBase.Section.Classification IsNot Nothing) Then
            classificationName = MyBase.Section.Classification.DisplayName
        End If
        Me.Header = $"Run {actionName} for classification {classificationName}"
    End Sub

End Class

#End Region

#Region "Built-In Custom-Actions Section"
Public Class BuiltinCustomActionsSectionPresenter
    Inherits ProfileSectionPresenter(Of BuiltinCustomActionSection)


    Public Sub New(modePresenter As ProfileEditorModePresenter, section As BuiltinCustomActionSection)
        MyBase.New(modePresenter, section)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, section As BuiltinCustomActionSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Sub UpdateVisibility()
        ' Hidden unconditionally; the base visibility logic is not consulted.
        MyBase.Visibility = ProfileSectionVisibility.Hidden
    End Sub
End Class

#End Region

#Region "Global Custom-Actions Section"

Public Class CustomActionsSectionPresenter
    Inherits ProfileSectionPresenter(Of CustomActionsSection)

    Public Sub New(modePresenter As ProfileEditorModePresenter, section As CustomActionsSection)
        MyBase.New(modePresenter, section)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, section As CustomActionsSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Sub UpdateVisibility()
        ' Hidden unconditionally, the same as the built-in actions container.
        Me.Visibility = ProfileSectionVisibility.Hidden
    End Sub


End Class

Public Class GlobalCustomActionsSectionPresenter
    Inherits ProfileSectionPresenter(Of GlobalCustomActionsSection)


    Public Sub New(modePresenter As ProfileEditorModePresenter, section As GlobalCustomActionsSection)
        MyBase.New(modePresenter, section)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, section As GlobalCustomActionsSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Public Overrides Sub UpdateVisibility()
        ' Always visible, whatever the base visibility logic would decide.
        Me.Visibility = ProfileSectionVisibility.Visible
    End Sub
End Class

#End Region
