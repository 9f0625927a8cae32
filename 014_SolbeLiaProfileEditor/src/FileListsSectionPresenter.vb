Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Container node for file lists. It overrides nothing, so all behaviour comes from the base
''' presenter.
''' </summary>
Public Class FileListsSectionPresenter
    Inherits ProfileSectionPresenter(Of FileListsSection)

    Public Sub New(services As IServiceContainer, profileSection As FileListsSection)
        MyBase.New(services, profileSection)
    End Sub
End Class
