Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Asks whether the drawing that references the saved model is saved with it.
    ''' </summary>
    Public Class SaveReferenceDrawingPresenter
        Inherits SolbeLia.Library.PresenterBase

        Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer)
            MyBase.New(serviceContainer)
        End Sub

    End Class

End Namespace
