' Makes the batch's current document show a named sheet and records that name under
' "ActiveSheetName" in the shared execution context, where later steps read it. SheetName is read
' from an XML attribute.
Imports SolbeLia.Interfaces.Cad
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public Class ActivateSheetBatchProcessStep
        Inherits DocumentBatchProcessStep

        Public Sub New()
        End Sub

        <XmlAttribute>
        Public Property SheetName As String

        Public Overrides Function ToString() As String
            Return $"Activate sheet {SheetName}"
        End Function

        ''' <summary>
        ''' Overwrites "ActiveSheetName", so the configuration check, print and export steps that
        ''' follow act on this sheet.
        ''' </summary>
        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            Dim doc As IDocument = Me.Document(context)
            ' A missing document fails the step instead of skipping it.
            If doc Is Nothing Then
                Throw New InvalidOperationException("No document in batch execution context.")
            End If
            doc.ActivateSheet(Me.SheetName)
            ' The name is stored only after ActivateSheet returns, so if activation throws, the
            ' earlier "ActiveSheetName" value stays in the context.
            context.SetObject(Of String)("ActiveSheetName", Me.SheetName)
        End Sub

    End Class

End Namespace
