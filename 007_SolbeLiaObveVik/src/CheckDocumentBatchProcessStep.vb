' Pauses a batch at a checkpoint until the "PauseEvent" in the execution context is signalled or
' the run is cancelled. While waiting, it keeps the UI responsive by calling the context's
' "DoEvents" action between 100 ms waits.
Imports System.Threading
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public Class CheckDocumentBatchProcessStep
        Inherits BatchProcessStep

        Public Sub New()
        End Sub

        <XmlAttribute> Public Property Key As String

        Public Overrides Function ToString() As String
            Return "Check document"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim evt As ManualResetEvent = context.GetObject(Of ManualResetEvent)("PauseEvent")
            Dim doEvents As Action = context.GetObject(Of Action)("DoEvents")
            If evt IsNot Nothing Then
                Do
                    If token.IsCancellationRequested Then
                        Exit Do
                    End If
                    If evt.WaitOne(100) Then
                        Exit Do
                    End If
                    doEvents()
                Loop
                ' Resetting re-arms the event, so the next check step pauses again instead of
                ' passing straight through; the reset also runs after cancellation.
                evt.Reset()
            End If
        End Sub

    End Class

End Namespace
