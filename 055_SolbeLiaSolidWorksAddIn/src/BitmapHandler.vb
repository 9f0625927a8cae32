' Saves bitmaps as uniquely named temporary files and deletes them all when disposed. Resource
' bitmaps are read from the parent object's assembly, and every saved path is recorded in a list
' that CleanFiles empties.
Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices

<ComVisible(False)>
Public Class BitmapHandler : Implements IDisposable
    Private _parent As Object
    Private _files As New List(Of String)
    Private disposedValue As Boolean = False

    Friend Sub New(parent As Object)
        If parent Is Nothing Then Throw New ArgumentNullException("parent")
        _parent = parent
    End Sub

    Public Function CreateTemporaryFileFromBitmap(bitmap As Bitmap, fileExtension As String) As String
        If bitmap Is Nothing Then Throw New ArgumentNullException("bitmap")
        Dim tmpPath As String = System.IO.Path.GetTempFileName
        ' GetTempFileName creates an empty .tmp file to reserve a unique name; deleting it lets
        ' the bitmap use that name with the requested extension, e.g. "tmp1A2B.tmp" becomes
        ' "tmp1A2B.bmp".
        File.Delete(tmpPath)
        Dim tmpFile As String = tmpPath.Replace(".tmp", fileExtension)
        Try
            bitmap.Save(tmpFile)
            ' Only files that saved successfully are tracked for deletion.
            _files.Add(tmpFile)
        Catch e As Exception
            Trace.TraceError(e.Message)
            Throw New ApplicationException("Failed to save temporary bitmap file: " + tmpFile, e)
        End Try

        Return tmpFile
    End Function

    Public Function CreateTemporaryFileFromResourceBitmap(resourceName As String) As String
        ' The resource name is resolved relative to the namespace of the parent's type.
        Dim rbms As Stream = Me._parent.GetType.Assembly.GetManifestResourceStream(Me._parent.GetType, resourceName)
        ' A missing resource returns an empty string instead of throwing.
        If rbms Is Nothing Then Return String.Empty
        Dim tmp As String
        Using rbp As New Bitmap(rbms)
            tmp = CreateTemporaryFileFromBitmap(rbp, System.IO.Path.GetExtension(resourceName))
        End Using
        rbms.Close()
        Return tmp
    End Function

    Protected Overridable Sub CleanFiles()
        ' Each delete failure is swallowed so one locked file does not stop the rest from being
        ' removed.
        For i As Integer = 0 To _files.Count - 1
            Try
                File.Delete(_files(i))
            Catch e As Exception
            End Try
        Next
        _files.Clear()
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposedValue Then Return
        If disposing Then
            CleanFiles()
        End If

        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
