Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of print mode that waits for the user to check rows and apply.
    ''' </summary>
    Public Class PrintModeWaitForInputStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
