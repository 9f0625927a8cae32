' Abstract Mode subclass that only forwards the application to Mode's constructor.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Public MustInherit Class HomeMode
    Inherits Mode

    Protected Sub New(application As IApplication)
        MyBase.New(application)
    End Sub

End Class
