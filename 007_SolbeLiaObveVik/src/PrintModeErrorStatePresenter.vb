Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A step stopped the batch: its message and where it failed. The batch stays unfinished, so it
    ''' can be taken up again.
    ''' </summary>
    Public Class PrintModeErrorStatePresenter
        Inherits BatchModeStatePresenter

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
        End Sub

        Public ReadOnly Property ErrorMessage As String
            Get
                Return ModePresenter.LastBatchProcess?.ErrorMessage
            End Get
        End Property

        Public ReadOnly Property StackTrace As String
            Get
                Return ModePresenter.LastBatchProcess?.StackTrace
            End Get
        End Property

    End Class

End Namespace
