Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of print mode that shows what went wrong when the batch could not run.
    ''' </summary>
    Public Class PrintModeErrorStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
