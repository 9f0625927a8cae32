' Stands in for Syncfusion.Pdf.PdfDocument and Syncfusion.Pdf.PdfDocumentBase of Syncfusion.Pdf.Base (paid,
' not served): a new document, merging PDF streams into it, and saving it. The work is handed on to PDFsharp.
Imports System.IO
Imports PdfSharp.Pdf.IO

Namespace Syncfusion.Pdf

    Public MustInherit Class PdfDocumentBase
        Implements IDisposable

        Friend ReadOnly Document As New PdfSharp.Pdf.PdfDocument()

        ''' <summary>
        ''' Appends every page of the source documents (PDF streams, byte arrays or file names) to
        ''' the destination, in the order given.
        ''' </summary>
        Public Shared Function Merge(destination As PdfDocumentBase, sourceDocuments As Object()) As PdfDocumentBase
            For Each source In sourceDocuments
                Using input = OpenSource(source)
                    For Each page In input.Pages
                        destination.Document.AddPage(page)
                    Next
                End Using
            Next
            Return destination
        End Function

        Private Shared Function OpenSource(source As Object) As PdfSharp.Pdf.PdfDocument
            If TypeOf source Is Stream Then Return PdfReader.Open(DirectCast(source, Stream), PdfDocumentOpenMode.Import)
            If TypeOf source Is Byte() Then Return PdfReader.Open(New MemoryStream(DirectCast(source, Byte())), PdfDocumentOpenMode.Import)
            Return PdfReader.Open(Convert.ToString(source, Globalization.CultureInfo.InvariantCulture), PdfDocumentOpenMode.Import)
        End Function

        Public Sub Save(stream As Stream)
            Document.Save(stream, False)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Document.Dispose()
        End Sub

    End Class

    Public Class PdfDocument
        Inherits PdfDocumentBase
    End Class

End Namespace
