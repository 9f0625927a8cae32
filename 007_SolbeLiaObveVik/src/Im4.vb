' Presents a preview of a CAD document. It copies the document to a temporary file on first
' request, builds a frozen WPF bitmap from the document's preview bytes, and deletes the temporary
' copy when disposed. UpdatePreview opens the document connection only for its own read and then
' closes it, so callers need not manage the connection. A user-facing exception for a missing
' workflow and a data cache source that keeps its base directory name are also declared.
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik

    Public Class DocumentPreviewPresenter
        Inherits SolbeLia.Library.PresenterBase

        Private _document As SolbeLia.Interfaces.Cad.IDocument
        Private _tempPath As String
        Private _previewBitmap As System.Windows.Media.Imaging.BitmapImage

        Public Sub New(ByVal application As SolbeLia.Library.Application.ApplicationBase, ByVal doc As SolbeLia.Interfaces.Cad.IDocument)
            MyBase.New(application)
            _document = doc
        End Sub

        Public ReadOnly Property Document As SolbeLia.Interfaces.Cad.IDocument
            Get
                Return _document
            End Get
        End Property

        Public ReadOnly Property DocumentPath As String
            Get
                Return _document.FullPath
            End Get
        End Property

        ''' <summary>
        ''' Copies only on the first call; later calls return the same path without copying again,
        ''' so later edits to the document are not reflected in the copy.
        ''' </summary>
        Public Function GetTempPath() As String
            If _tempPath Is Nothing Then
                Dim newFileName As String = System.IO.Path.GetTempFileName()
                ' GetTempFileName creates an empty file; it is removed because the copy goes to a
                ' different name, the same name with the document's extension appended, e.g. X.tmp
                ' becomes X.tmp followed by that extension.
                System.IO.File.Delete(newFileName)
                newFileName = newFileName & System.IO.Path.GetExtension(_document.FileName)
                System.IO.File.Copy(_document.FullPath, newFileName, True)
                _tempPath = newFileName
            End If
            Return _tempPath
        End Function


        Public ReadOnly Property PreviewBitmap As System.Windows.Media.Imaging.BitmapImage
            Get
                Return _previewBitmap
            End Get
        End Property

        ''' <summary>
        ''' If the preview bytes are Nothing, the previous bitmap stays in place, yet
        ''' PropertyChanged is still raised.
        ''' </summary>
        Public Sub UpdatePreview()
            If _document IsNot Nothing Then
                Dim wasClosed As Boolean = False
                If Not _document.ConnectionIsOpen Then
                    _document.OpenConnection(True)
                    wasClosed = True
                End If

                Try
                Dim bytes() As Byte = _document.GetPreviewBitmapBytes()
                Dim img As System.Windows.Media.Imaging.BitmapImage = Nothing
                If bytes IsNot Nothing Then

                    img = New System.Windows.Media.Imaging.BitmapImage
                    Using mstream As System.IO.MemoryStream = New System.IO.MemoryStream(bytes)
                        mstream.Seek(0, System.IO.SeekOrigin.Begin)
                        img.BeginInit()
                        img.CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat
                        ' OnLoad decodes the whole image during EndInit, which lets the memory
                        ' stream be disposed when the Using block ends.
                        img.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
                        img.UriSource = Nothing
                        img.StreamSource = mstream
                        img.EndInit()
                    End Using
                    ' Freezing makes the bitmap read-only so it can be handed to other threads,
                    ' such as the UI thread.
                    img.Freeze()
                    _previewBitmap = img
                End If
                Finally
                ' Closes the connection only if this method opened it, even when reading the
                ' preview throws.
                If wasClosed Then _document.CloseConnection()
                End Try
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("PreviewBitmap"))
            End If
        End Sub

        ''' <summary>
        ''' Deletes the temporary copy whatever the value of the disposing flag.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            If _tempPath IsNot Nothing Then
                If System.IO.File.Exists(_tempPath) Then
                    System.IO.File.Delete(_tempPath)
                End If
            End If
        End Sub

    End Class



    Public Class WorkflowNotFoundException
        Inherits SolbeLia.Interfaces.Application.UserFriendlyException


        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class


    Public Class ObveVikDataCacheSource
        Inherits DataCacheSource

        Public Overrides ReadOnly Property BaseDirectoryName As String
            Get
                Return MyBase.BaseDirectoryName
            End Get
        End Property
    End Class

End Namespace
