' Two steps bracket document work: the first saves the document's active sheet name in the
' execution context under "ActiveSheetName", and the second reactivates that sheet. Export and
' print steps in between read the same key to decide which sheet they handle.
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    Public Class StoreActiveSheetNameBatchProcessStep
        Inherits DocumentBatchProcessStep

        Public Sub New()
        End Sub

        Public Overrides Function ToString() As String
            Return "Store original active sheet"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim doc As IDocument = Me.Document(context)
            If doc Is Nothing Then
                Throw New InvalidOperationException("No document in batch execution context.")
            End If
            ' A document without an active sheet stores nothing, so the restore step has no name
            ' to reactivate unless an earlier value is still in the context.
            If doc.ActiveSheet IsNot Nothing Then
                context.SetObject(Of String)("ActiveSheetName", doc.ActiveSheet.Name)
            End If
        End Sub

    End Class

    Public Class RestoreActiveSheetNameBatchProcessStep
        Inherits DocumentBatchProcessStep

        Public Sub New()
        End Sub

        Public Overrides Function ToString() As String
            Return "Restore original active sheet"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim doc As IDocument = Me.Document(context)
            If doc Is Nothing Then
                Throw New InvalidOperationException("No document in batch execution context.")
            End If
            Dim sheetName As String = context.GetObject(Of String)("ActiveSheetName")
            ' A missing name leaves the current sheet active.
            If sheetName IsNot Nothing Then
                doc.ActivateSheet(sheetName)
            End If
        End Sub

    End Class

End Namespace
