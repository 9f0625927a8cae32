Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The rows are read: the user checks rows, picks the batch profile and the target directory,
    ''' and starts the batch with Apply.
    ''' </summary>
    Public Class PrintModeWaitForInputStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
