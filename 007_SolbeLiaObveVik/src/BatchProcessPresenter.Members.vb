Imports System.ComponentModel

Namespace SolbeLia.ObveVik

    Partial Public Class BatchProcessPresenter

        Public Event StepStarted As EventHandler(Of BatchProcessStepPresenterEventArgs)
        Public Event StepCompleted As EventHandler(Of BatchProcessStepPresenterEventArgs)
        Public Event StepFailed As EventHandler(Of BatchProcessStepPresenterEventArgs)

        ''' <summary>
        ''' Raises the event that matches the step's new status; other statuses raise none.
        ''' </summary>
        Friend Sub OnStepStatusChanged(stepPresenter As BatchProcessStepPresenter)
            Dim e = New BatchProcessStepPresenterEventArgs(stepPresenter)
            Select Case stepPresenter.Status
                Case BatchProcessStepStatus.Running
                    RaiseEvent StepStarted(Me, e)
                Case BatchProcessStepStatus.Completed
                    RaiseEvent StepCompleted(Me, e)
                Case BatchProcessStepStatus.Failed
                    RaiseEvent StepFailed(Me, e)
            End Select
        End Sub

    End Class

    Partial Public Class BatchProcessStepPresenter

        ''' <summary>
        ''' A change made off the dispatcher comes back here on it; the parent is told once, there.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If e.PropertyName = "Status" AndAlso CheckAccess() AndAlso Parent IsNot Nothing Then Parent.OnStepStatusChanged(Me)
        End Sub

    End Class

End Namespace
