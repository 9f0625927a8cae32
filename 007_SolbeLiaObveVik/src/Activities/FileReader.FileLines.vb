' Lazily yields the lines of the file named by _fileName, yielding nothing when it does not exist,
' and exposes the open reader in _streamReader while lines are being read.
Imports System.IO

Namespace SolbeLia.ObveVik.Activities
Partial Public Class FileReader
    Implements IDisposable

    Private Iterator Function FileLines() As IEnumerable(Of String)
        If Not File.Exists(_fileName) Then
            Return
        End If

        Using streamReader = New StreamReader(_fileName)
            _streamReader = streamReader
            Do Until streamReader.EndOfStream
                Yield streamReader.ReadLine()
            Loop
            _streamReader = Nothing
        End Using
    End Function
End Class
End Namespace
