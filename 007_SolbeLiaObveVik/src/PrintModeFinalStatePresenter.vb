Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The batch ran to its end (or was cancelled, and can be taken up again).
    ''' </summary>
    Public Class PrintModeFinalStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
        End Sub

        Public ReadOnly Property BatchProcess As BatchProcess
            Get
                Return ModePresenter.LastBatchProcess
            End Get
        End Property

    End Class

End Namespace
