Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The state of copy mode that shows the outcome after the rows were copied.
    ''' </summary>
    Public Class CopyModeFinalStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

End Namespace
