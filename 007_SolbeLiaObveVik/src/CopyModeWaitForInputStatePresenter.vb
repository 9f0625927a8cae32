Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of copy mode that waits for the user to check rows and apply.
    ''' </summary>
    Public Class CopyModeWaitForInputStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
