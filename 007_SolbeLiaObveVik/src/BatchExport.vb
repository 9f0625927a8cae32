' Loads, names and creates batch-export definitions stored as files, passing the "Export" and
' "BatchExport" arguments to BatchProcess for file naming and lookup. Loaded and new instances
' carry their file path in FullPath. Initialize seeds the execution context with an empty
' "PdfFiles" map before any step runs.
Imports System.IO
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public Class BatchExport
        Inherits BatchProcess

        Public Shared Function Deserialize(fileName As String) As BatchExport
            ' CType throws InvalidCastException if the deserialized object is some other
            ' BatchProcess type.
            Dim batch As BatchExport = CType(BatchProcess.Deserialize(fileName), BatchExport)
            batch.FullPath = fileName
            Return batch
        End Function

        Public Shared Function GetNewFileName() As String
            Return BatchProcess.GetNewFilename("Export", "BatchExport")
        End Function

        Public Shared Function GetLatestFileName() As String
            Return BatchProcess.GetLatestBatchFileName("Export", "BatchExport")
        End Function

        Public Shared Function GetLatest() As BatchExport
            Dim latestFileName As String = GetLatestFileName()
            ' When no batch file is found, Nothing is returned and no deserialization is
            ' attempted.
            If latestFileName Is Nothing Then
                Return Nothing
            End If
            Return Deserialize(latestFileName)
        End Function

        Public Shared Function CreateNew() As BatchExport
            ' The new instance only receives the path; this method does not save it.
            Dim fileName As String = GetNewFileName()
            Dim batchExport As New BatchExport With {
                .FullPath = fileName
            }
            Return batchExport
        End Function

        Public Overrides Sub Initialize(context As BatchProcessExecutionContext)
            MyBase.Initialize(context)
            context.SetObject(Of Dictionary(Of String, List(Of FileInfo)))("PdfFiles", New Dictionary(Of String, List(Of FileInfo)))
        End Sub

        ''' <summary>
        ''' Day, month, year order with a 24-hour clock and milliseconds.
        ''' </summary>
        Public Const TimeStampFormat As String = "dd.MM.yyyy HH:mm:ss.fff"

    End Class

End Namespace
