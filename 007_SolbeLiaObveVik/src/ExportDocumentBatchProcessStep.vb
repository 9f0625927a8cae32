' Adds target-file handling to the export steps. Before a subclass exports, DoExecute clears the
' skip flag, runs the configuration check, records a start timestamp, lists the target file and
' creates its folder. Verify then requires that the file exists and was written after that
' timestamp. The DXF subclass performs the actual export and can mark an empty sheet as skipped.
Imports SolbeLia.Interfaces.Cad
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public MustInherit Class ExportDocumentBatchProcessStep
        Inherits ExportDocumentBatchProcessStepBase

        Protected Sub New()
        End Sub

        <XmlAttribute> Public Property TargetFileName As String

        Public Overrides Function ToString() As String
            Return $"Export document as {Path.GetFileName(TargetFileName)}"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            ' Cleared before the base check so that a flag left by an earlier skipped step does
            ' not hide this step's missing output.
            Me.IgnoreMissingOutput(context) = False
            MyBase.DoExecute(context, token)
            ' Taken before the subclass writes the file, so any write by this step yields a later
            ' LastWriteTime.
            Dim timestamp As DateTime = DateTime.Now
            context.SetObject(Of DateTime)("Timestamp", timestamp)
            Dim files As List(Of FileInfo) = context.GetObject(Of List(Of FileInfo))("Files")
            If files IsNot Nothing Then
                ' The file is listed before the export runs, so it stays listed even if the export
                ' later fails.
                files.Add(New FileInfo(Me.TargetFileName))
            End If
            Dim targetFolder As String = Path.GetDirectoryName(Me.TargetFileName)
            If Not Directory.Exists(targetFolder) Then
                Directory.CreateDirectory(targetFolder)
            End If
        End Sub

        Public Overrides Sub Verify(context As BatchProcessExecutionContext)
            MyBase.Verify(context)
            If Not MyBase.IgnoreMissingOutput(context) Then
                If File.Exists(Me.TargetFileName) Then
                    Dim timestamp As DateTime = context.GetObject(Of DateTime)("Timestamp")
                    Dim targetFile As New FileInfo(Me.TargetFileName)
                    ' For example, a timestamp of 10:00:00.000 and a file last written at 09:58
                    ' means the file is stale, left from an earlier run.
                    If targetFile.LastWriteTime < timestamp Then
                        Throw New Exception("The target file exists, but was not updated.")
                    End If
                Else
                    Throw New FileNotFoundException($"Export failed, target file {Me.TargetFileName} does not exist.")
                End If
            End If
        End Sub

    End Class

    Public Class ExportDwgDxfBatchProcessStep
        Inherits ExportDocumentBatchProcessStep

        Public Sub New()
        End Sub

        Public Overrides Function ToString() As String
            Return $"Export document as DXF to {Path.GetFileName(TargetFileName)}"
        End Function

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim oDef As DwgDxfOutputSectionBase = Me.Definition(context)
            Dim doc As IDocument = Me.Document(context)
            ' Both ExportSheets and ExcludeEmptySheets must be set, and the skip applies only to
            ' drawings.
            If doc.Type = DocumentType.Drawing AndAlso (oDef.ExportSheets And oDef.ExcludeEmptySheets) Then
                Dim sheet As IDrawingSheet = TryCast(doc.ActiveSheet, IDrawingSheet)
                If sheet IsNot Nothing AndAlso sheet.IsEmpty Then
                    ' Set before skipping so Verify does not report the missing file. Each export
                    ' step clears the flag when it starts.
                    Me.IgnoreMissingOutput(context) = True
                    Throw New TaskSkippedException("Sheet is empty.")
                End If
            End If
            ' The definition supplies the sheet mode, DXF version, map file and 1:1 scaling.
            doc.Export(Me.TargetFileName, oDef.ExportSheets, oDef.DxfVersion, oDef.EnableMapFile, oDef.EffectiveMapFileName, oDef.ScaleOutput1to1)
        End Sub

    End Class

End Namespace
