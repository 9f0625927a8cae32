' Presenter for the regular lists container section, relying fully on the base presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class RegularListsSectionPresenter
    Inherits ProfileSectionPresenter(Of RegularListsSection)

    Public Sub New(services As IServiceContainer, profileSection As RegularListsSection)
        MyBase.New(services, profileSection)
    End Sub
End Class
