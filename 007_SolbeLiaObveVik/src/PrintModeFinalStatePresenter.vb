Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of print mode that shows the outcome after the outputs were processed.
    ''' </summary>
    Public Class PrintModeFinalStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
