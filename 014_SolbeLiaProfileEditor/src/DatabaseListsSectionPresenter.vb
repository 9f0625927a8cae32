' Presenter for a database lists section that adds nothing beyond the base presenter's behaviour.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class DatabaseListsSectionPresenter
    Inherits ProfileSectionPresenter(Of DatabaseListsSection)

    Public Sub New(services As IServiceContainer, profileSection As DatabaseListsSection)
        MyBase.New(services, profileSection)
    End Sub
End Class
