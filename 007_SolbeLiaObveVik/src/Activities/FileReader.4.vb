Imports System.Activities
Imports System.IO
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' A class that reads large files efficiently.
    ''' </summary>
    Public Class FileReader : Implements IDisposable

#Region "Private"
        Private _fileName As String
        Private _streamReader As StreamReader
#End Region

        Public Sub New(fileName As String)
            _fileName = fileName
        End Sub

        ''' <summary>
        ''' Lazy: the file is opened only when enumeration starts, and each enumeration opens its
        ''' own reader. A missing file gives an empty sequence rather than an error.
        ''' </summary>
        Public Function ReadLines() As IEnumerable(Of String)
            Return ReadLinesFromFile()
        End Function

        Private Iterator Function ReadLinesFromFile() As IEnumerable(Of String)
            If File.Exists(_fileName) Then
                Using sr As New StreamReader(_fileName)
                    ' Kept so that Dispose can close the reader if the caller abandons enumeration
                    ' midway.
                    _streamReader = sr

                    Do Until _streamReader.EndOfStream
                        Dim line = _streamReader.ReadLine()
                        Yield line
                    Loop
                    _streamReader = Nothing
                End Using
            End If
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If _streamReader IsNot Nothing Then _
                     _streamReader.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
