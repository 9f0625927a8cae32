Imports System.IO
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Closes the document of a row again when OpenDocumentBatchProcessStep opened it, and takes it
    ''' and its BOM row out of the context.
    ''' </summary>
    Public Class CloseDocumentBatchProcessStep
        Inherits DocumentBatchProcessStep

        Public Sub New()
        End Sub

        Public Overrides Function ToString() As String
            Return $"Close document {Path.GetFileName(FileName)}"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim row = context.GetObject(Of BomRow)("BomRow")
            If row IsNot Nothing Then
                row.Dispose()
                context.SetObject(Of BomRow)("BomRow", Nothing)
            End If
            Dim doc As IDocument = Me.Document(context)
            If doc IsNot Nothing AndAlso CloseDocument(context, FileName) Then
                doc.Close()
                CloseDocument(context, FileName) = False
            End If
            Me.Document(context) = Nothing
        End Sub

    End Class

End Namespace
