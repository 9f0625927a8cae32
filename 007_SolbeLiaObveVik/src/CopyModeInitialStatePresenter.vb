Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state copy mode starts in with an active document.
    ''' </summary>
    Public Class CopyModeInitialStatePresenter
        Inherits BatchModeInitialStatePresenter

        Friend Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
