''' <summary>
''' Presents the EPDM commands section of a profile and ties its visibility to whether the section
''' has children. With no children it is Hidden, otherwise Visible. The same rule applies both to
''' the initial value and to each UpdateVisibility call.
''' </summary>
Public Class EpdmCommandsSectionPresenter
    Inherits ProfileSectionPresenter(Of ObveVik.EpdmCommandsSection)
    Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer, section As ObveVik.EpdmCommandsSection)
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
