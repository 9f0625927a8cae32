' Lets a user switch environment sections on and off from their context menu. The menu item reads
' the section's IsActive flag to choose an "Activate" or "Deactivate" label. On execution it flips
' that flag, refreshes the header of each EnvironmentSectionPresenter under the same parent
' presenter, and then rebuilds the editor mode. The presenter's header is the section's name, with
' " (Active)" appended while the flag is set.
Imports System
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class ActivateEnvironmentContextMenu
    Inherits ProfileSectionContextMenuItem

    ''' <summary>
    ''' Always enabled. The label is computed now and recomputed on each Update, so it tracks the
    ''' current flag.
    ''' </summary>
    Friend Sub New(ByVal parent As ProfileSectionContextMenuItem)
        MyBase.New(parent, "Modes.ProfileEditorMode.ProfileSections.ByType.EnvironmentSection.ActivateEnvironmentMenuItem")
        Me.CanExecute = True
        UpdateHeader()
    End Sub

    ''' <summary>
    ''' Falls back to "Activate Environment" when the section is not an EnvironmentSection, so the
    ''' label is never empty.
    ''' </summary>
    Private Sub UpdateHeader()
        Dim environmentSection = TryCast(Me.SectionPresenter.Section, EnvironmentSection)
        If (environmentSection IsNot Nothing) Then
            If (environmentSection.IsActive) Then
                Me.Header = "Deactivate Environment"
            Else
                Me.Header = "Activate Environment"
            End If
        Else
            Me.Header = "Activate Environment"
        End If

    End Sub

    Public Overrides ReadOnly Property IconResourceKey As Type
        Get
            Return GetType(EnvironmentSection)
        End Get
    End Property

    Public Overrides Sub Update()
        MyBase.Update()
        UpdateHeader()
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' A section that is not an EnvironmentSection makes execution do nothing: no toggle, no
        ' header refresh and no rebuild.
        Dim feature = TryCast(Me.SectionPresenter.Section, EnvironmentSection)
        If (feature IsNot Nothing) Then
            feature.IsActive = Not feature.IsActive
            Me.UpdateHeader()
            UpdateAllEnvironmentPresenters()

            ' Rebuild runs last, after the flag and every header have been updated.
            Me.ProfileEditorModePresenter.Mode.Rebuild()
        End If
    End Sub

    Private Sub UpdateAllEnvironmentPresenters()
        'Need to make sure the headers of all environments are redrawn
        If (Me.SectionPresenter IsNot Nothing AndAlso Me.SectionPresenter.Parent IsNot Nothing AndAlso Me.SectionPresenter.Parent.Children IsNot Nothing) Then
            ' Presenters of other types under the same parent are skipped by the TryCast.
            For Each pres In Me.SectionPresenter.Parent.Children
                Dim environmentPresenter = TryCast(pres, EnvironmentSectionPresenter)
                If (environmentPresenter IsNot Nothing) Then
                    environmentPresenter.UpdateHeader()
                End If
            Next
        End If
    End Sub

End Class

Public Class EnvironmentSectionPresenter
    Inherits ProfileSectionPresenter(Of EnvironmentSection)


    Public Sub New(modePresenter As ProfileEditorModePresenter, section As EnvironmentSection)
        MyBase.New(modePresenter, section)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, section As EnvironmentSection)
        MyBase.New(serviceContainer, section)
    End Sub

    ''' <summary>
    ''' Name wins, and DisplayName is used only when Name is null or empty. For example, Name "Site"
    ''' while active gives "Site (Active)"; an empty Name with DisplayName "Environment", inactive,
    ''' gives "Environment".
    ''' </summary>
    Friend Overrides Sub UpdateHeader()
        Dim t = ""
        If (Not String.IsNullOrEmpty(Me.Section.Name)) Then
            t = Me.Section.Name
        Else
            t = Me.Section.DisplayName
        End If


        If (Me.Section.IsActive) Then
            Me.Header = t & " (Active)"
        Else
            Me.Header = t
        End If


    End Sub

    Public Overrides Function InternalCreateContextMenu() As ProfileSectionContextMenuItem
        Dim toReturn = MyBase.InternalCreateContextMenu()
        ' Appends the activate/deactivate toggle after the base menu entries.
        toReturn.Children.Add(New ActivateEnvironmentContextMenu(toReturn))
        Return toReturn
    End Function

End Class
