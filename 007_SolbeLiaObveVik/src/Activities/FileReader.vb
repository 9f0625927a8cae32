Imports System.IO

Namespace SolbeLia.ObveVik.Activities

''' <summary>
''' Holds a file name and opens the file only while EnumerateRows is being iterated.
''' </summary>
Public Class FileReader
    Implements IDisposable

    Private _fileName As String
    Private _streamReader As StreamReader

    Friend Sub New(fileName As String)

        _fileName = fileName

    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If _streamReader IsNot Nothing Then
                    _streamReader.Close()
                    _streamReader.Dispose()
                    _streamReader = Nothing
                End If
            End If
        End If
        ' Set on every call, so any later Dispose does nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Iterator Function EnumerateRows() As IEnumerable(Of String)

        ' A missing file yields no rows instead of throwing.
        If File.Exists(_fileName) Then
            Using reader As New StreamReader(_fileName)
                ' Tracked so that Dispose can close a file whose enumeration was abandoned part
                ' way.
                _streamReader = reader
                While Not reader.EndOfStream()
                    ' ReadLine drops line terminators, so "a\nb\n" yields "a" and "b" with no
                    ' trailing empty row.
                    Yield reader.ReadLine()
                End While
                _streamReader = Nothing
            End Using
        End If

    End Function

End Class

End Namespace
