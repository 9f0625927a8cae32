' Presenter for the number generators container section; it adds no behaviour to the base
' presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class NumberGeneratorsSectionPresenter
    Inherits ProfileSectionPresenter(Of NumberGeneratorsSection)

    Public Sub New(services As IServiceContainer, profileSection As NumberGeneratorsSection)
        MyBase.New(services, profileSection)
    End Sub
End Class
