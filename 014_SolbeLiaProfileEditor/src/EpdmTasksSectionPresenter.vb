''' <summary>
''' Presents the EPDM tasks section of a profile and ties its visibility to its children. An empty
''' Children collection gives Hidden, anything else gives Visible. The rule is the same for the
''' initial visibility and for later UpdateVisibility calls.
''' </summary>
Public Class EpdmTasksSectionPresenter
    Inherits ProfileSectionPresenter(Of ObveVik.EpdmTasksSection)
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As ObveVik.EpdmTasksSection)
        MyBase.New(serviceContainer, section)
    End Sub

    Protected Overrides Function GetInitialVisibility(section As ObveVik.ProfileSection) As ProfileSectionVisibility
        If section.Children.Count = 0 Then Return ProfileSectionVisibility.Hidden
        Return ProfileSectionVisibility.Visible

    End Function

    Public Overrides Sub UpdateVisibility()
        If Section.Children.Count = 0 Then
            Visibility = ProfileSectionVisibility.Hidden
            Exit Sub
        End If
        Visibility = ProfileSectionVisibility.Visible
    End Sub

End Class
