' Runs a callback that the host may have stored in the execution context under
' "EnableCheckingDocuments", after the base step's own execution.
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public Class EnableCheckingDocumentsBatchProcessStep
        Inherits BatchProcessStep

        Public Sub New()
        End Sub

        ''' <summary>
        ''' This label is fixed because the step has no settings of its own.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "Enable checking documents"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            ' Base execution runs first, so the callback fires only after it returns normally.
            MyBase.DoExecute(context, token)
            ' The callback is optional: when the context holds no "EnableCheckingDocuments"
            ' action, this step does nothing.
            Dim EnableCheckingDocuments As Action = context.GetObject(Of Action)("EnableCheckingDocuments")
            If EnableCheckingDocuments IsNot Nothing Then
                EnableCheckingDocuments()
            End If
        End Sub

    End Class

End Namespace
