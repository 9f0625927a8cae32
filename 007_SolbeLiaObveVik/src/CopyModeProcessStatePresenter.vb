Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of copy mode that copies the checked rows.
    ''' </summary>
    Public Class CopyModeProcessStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
