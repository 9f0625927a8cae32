Imports SolbeLia.ObveVik

''' <summary>
''' A table view; each kind of table gives its own editor.
''' </summary>
Public MustInherit Class TableSectionPresenter(Of T As TableSectionBase)
    Inherits ProfileSectionPresenter(Of T)

    Protected Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As T)
        MyBase.New(serviceContainer, section)
    End Sub

End Class
