' Presents a root section as a tab whose visible child sections can be fixed from outside, instead
' of being worked out by the base presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Application
Imports SolbeLia.Interfaces.Application
Public Class SectionTabSectionPresenter
    Inherits RootSectionPresenter

    Private ReadOnly _visibleChildSections As IEnumerable(Of ObveVik.ProfileSection)

    Sub New(ByVal profileEditorModePresenter As ProfileEditorModePresenter, section As ObveVik.RootSection)
        MyBase.New(profileEditorModePresenter, section)
    End Sub

    Public Sub New(serviceContainer As IServiceContainer, section As RootSection)
        MyBase.New(serviceContainer, section)
    End Sub
    ''' <summary>
    ''' This is the only constructor that sets the visible child sections.
    ''' </summary>
    Sub New(ByVal profileEditorModePresenter As ProfileEditorModePresenter, section As ObveVik.RootSection, visibleChildSections As IEnumerable(Of ObveVik.ProfileSection))
        MyBase.New(profileEditorModePresenter, section)
        _visibleChildSections = visibleChildSections
    End Sub

    ''' <summary>
    ''' With the other two constructors this returns Nothing, because the field is never assigned
    ''' there.
    ''' </summary>
    Friend Overrides ReadOnly Property VisibleChildSections As IEnumerable(Of ObveVik.ProfileSection)
        Get
            Return _visibleChildSections
        End Get
    End Property
End Class
