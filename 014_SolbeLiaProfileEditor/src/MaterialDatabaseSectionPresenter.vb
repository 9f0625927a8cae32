' Presenter for a material database section that only overrides the header, taking it from the
' section name.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public Class MaterialDatabaseSectionPresenter
    Inherits ProfileSectionPresenter(Of MaterialDatabaseSection)

    Public Sub New(services As IServiceContainer, profileSection As MaterialDatabaseSection)
        MyBase.New(services, profileSection)
    End Sub

    Friend Overrides Sub UpdateHeader()
        Header = Section.Name
    End Sub
End Class
