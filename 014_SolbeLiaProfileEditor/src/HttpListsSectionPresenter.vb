' Presenter for an HTTP lists section with no behaviour of its own beyond the base presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class HttpListsSectionPresenter
    Inherits ProfileSectionPresenter(Of HttpListsSection)

    Public Sub New(services As IServiceContainer, profileSection As HttpListsSection)
        MyBase.New(services, profileSection)
    End Sub
End Class
