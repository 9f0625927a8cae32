' Presenter for a file names section that relies entirely on the base presenter's behaviour.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class FileNamesSectionPresenter
    Inherits ProfileSectionPresenter(Of FileNamesSection)

    Public Sub New(services As IServiceContainer, profileSection As FileNamesSection)
        MyBase.New(services, profileSection)
    End Sub
End Class
