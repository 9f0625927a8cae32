Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Names the step presenter whose status changed.
    ''' </summary>
    Public Class BatchProcessStepPresenterEventArgs
        Inherits EventArgs

        Public Sub New(stepPresenter As BatchProcessStepPresenter)
            Me.StepPresenter = stepPresenter
        End Sub

        Public ReadOnly Property StepPresenter As BatchProcessStepPresenter

    End Class
End Namespace
