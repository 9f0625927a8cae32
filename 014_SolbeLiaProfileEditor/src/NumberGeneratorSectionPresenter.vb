' Abstract base for number generator presenters that limits the section type to
' NumberGeneratorSectionBase and forwards construction.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

Public MustInherit Class NumberGeneratorSectionPresenter(Of T As NumberGeneratorSectionBase)
    Inherits ProfileSectionPresenter(Of T)

    Public Sub New(services As IServiceContainer, profileSection As T)
        MyBase.New(services, profileSection)
    End Sub
End Class
