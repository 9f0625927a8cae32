' Event argument types that carry the step whose state changed and, for failures, the exception
' from FailExecution, which holds only the original message.
Namespace SolbeLia.ObveVik
    Public Class BatchProcessStepEventArgs
        Inherits EventArgs

        Public Sub New(step_ As BatchProcessStep)
            Me.Step = step_
        End Sub

        Public ReadOnly Property [Step] As BatchProcessStep

    End Class

    Public Class BatchProcessStepFailedEventArgs
        Inherits BatchProcessStepEventArgs

        Public Sub New(step_ As BatchProcessStep, ex As Exception)
            MyBase.New(step_)
            Exception = ex
        End Sub

        Public ReadOnly Property Exception As Exception

    End Class
End Namespace
