Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' The About dialog of the application.
    ''' </summary>
    Public Class AboutDialogPresenter
        Inherits PresenterBase

        Public Sub New(serviceContainer As IServiceContainer)
            MyBase.New(serviceContainer)
        End Sub

    End Class

End Namespace
