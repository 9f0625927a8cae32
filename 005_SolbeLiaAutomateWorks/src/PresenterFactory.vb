''' <summary>
''' Extends the library presenter factory by also registering WorkbookPresenter after the base
''' registrations.
''' </summary>
Public Class PresenterFactory
    Inherits SolbeLia.Library.Application.PresenterFactory
    Public Sub New(application As SolbeLia.Interfaces.Application.IApplication)
        MyBase.New(application)
    End Sub

    Public Overrides Sub Initialize()
        MyBase.Initialize()
        RegisterType(GetType(WorkbookPresenter))
    End Sub
End Class
