Namespace Offline
''' <summary>
''' Owns one Document Manager document from construction until Dispose, which closes it with
''' CloseDoc.
''' </summary>
Friend Class DocumentManagerDocumentWrapper
    Implements IDisposable


    Private _fullPath As String
    Private _document As SwDocumentMgr.SwDMDocument12

    Public ReadOnly Property Document() As SwDocumentMgr.SwDMDocument12
        Get
            Return _document
        End Get
    End Property

    Friend Sub New(ByVal fullPath As String)
        _fullPath = fullPath
        ' Document can be Nothing; Dispose checks for that before closing.
        _document = DocumentDataAdapter.GetDocument(_fullPath)
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            If Not _document Is Nothing Then
                _document.CloseDoc()
                _document = Nothing
            End If

        End If
        ' Later calls to Dispose do nothing, so the document is closed at most once.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
