Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of copy mode that shows what went wrong when the batch could not run.
    ''' </summary>
    Public Class CopyModeErrorStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
