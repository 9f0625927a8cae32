' Exports the context document to TargetFileName in the format given by its extension. Sheets are
' exported only when an active sheet name was stored, and image targets are first switched to an
' isometric, zoomed-to-fit view.
Imports SolbeLia.Interfaces.Cad
Imports System.IO
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public Class ExportSelectedFileFormatBatchProcessStep
        Inherits ExportDocumentBatchProcessStep

        Public Sub New()
        End Sub

        <XmlAttribute> Public Property FileExtension As String

        Public Overrides Function ToString() As String
            Return $"Export document as {Me.FileExtension} to {Path.GetFileName(TargetFileName)}"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim exportSheets As Boolean = True
            Dim sheetName As String = context.GetObject(Of String)("ActiveSheetName")
            If String.IsNullOrEmpty(sheetName) Then
                exportSheets = False
            End If
            Dim doc = Document(context)
            Dim extension As String = Path.GetExtension(TargetFileName).ToLower()
            ' ToLower makes .PNG match too; other extensions keep the current view.
            If {".jpg", ".png", ".tif"}.Contains(extension) Then
                doc.ShowDefaultView(DefaultView.TopLeftIsometric)
                doc.ZoomToFit()
            End If
            ' The DXF-specific arguments are passed as Nothing or False.
            doc.Export(TargetFileName, exportSheets, Nothing, False, Nothing, False)
        End Sub

    End Class

End Namespace
