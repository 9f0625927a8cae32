Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Shows an error the mode ran into.
    ''' </summary>
    Public Class ErrorViewPresenter
        Inherits SolbeLia.Library.PresenterBase

        Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer)
            MyBase.New(serviceContainer)
        End Sub

    End Class

End Namespace
