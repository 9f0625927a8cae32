Imports System.IO
Imports System.Xml.Serialization
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Opens the document of a row in the batch's document context and puts it, and its BOM row for
    ''' the custom action steps, in the context. A document that had no window before is marked to
    ''' be closed again by CloseDocumentBatchProcessStep.
    ''' </summary>
    Public Class OpenDocumentBatchProcessStep
        Inherits DocumentBatchProcessStep

        Public Sub New()
        End Sub

        <XmlAttribute>
        Public Property ConfigurationName As String

        Public Overrides Function ToString() As String
            Return $"Open document {Path.GetFileName(FileName)}"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim documentContext = Me.DocumentContext(context)
            If documentContext Is Nothing Then
                Throw New InvalidOperationException("No document context in batch execution context.")
            End If
            Dim doc = documentContext.GetDocument(FileName)
            If doc Is Nothing Then
                Throw New FileNotFoundException($"Document {FileName} could not be opened.", FileName)
            End If
            If Not doc.HasOwnWindow Then
                doc.Open()
                CloseDocument(context, FileName) = True
            End If
            Me.Document(context) = doc
            Dim batchMode = Me.Mode(context)
            If batchMode IsNot Nothing Then
                Dim reference = batchMode.DocumentReferences.GetReference(FileName, ConfigurationName, Nothing, True)
                If reference IsNot Nothing Then context.SetObject(Of BomRow)("BomRow", New BomRow(batchMode, reference))
            End If
        End Sub

    End Class

End Namespace
