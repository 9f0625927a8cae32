' Runs the pre-process task on the document referenced by the BatchExport in the context.
Namespace SolbeLia.ObveVik
    Public Class RunPreProcessActivityBatchProcessStep
        Inherits RunActivityBatchProcessStepBase

        Public Overrides Function ToString() As String
            Return $"Run pre-process activity ""{ActivityName}"""
        End Function

        Public Overrides Sub DoExecute(ByVal context As BatchProcessExecutionContext, ByVal token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)

            Dim presenter = DirectCast(DirectCast(Mode(context).Presenter, BatchModePresenter).CurrentStatePresenter, PrintModeProcessStatePresenter)
            Dim group = context.GetObject(Of BatchExport)()
            If group IsNot Nothing Then
                ' A True result cancels the CancellationTokenSource registered in the context, if
                ' there is one. With no BatchExport, only the base log line is written.
                If presenter.RunPreProcessTask(token, {New System.IO.FileInfo(group.ReferencedDocumentPath)}) Then
                    context.GetObject(Of Threading.CancellationTokenSource)()?.Cancel()
                End If
            End If
        End Sub

    End Class
End Namespace
