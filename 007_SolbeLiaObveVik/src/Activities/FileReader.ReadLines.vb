' Reads a text file one line at a time on demand. A missing file gives an empty sequence. The open
' reader stays in a field while the loop runs.
Namespace SolbeLia.ObveVik.Activities

    Partial Public Class FileReader : Implements IDisposable

        Public Iterator Function ReadLines() As IEnumerable(Of String)

            ' A missing file ends the sequence with no items instead of throwing.
            If Not System.IO.File.Exists(Me._fileName) Then Exit Function

            Using sr As New System.IO.StreamReader(Me._fileName)

                Me._streamReader = sr

                While sr.EndOfStream = False

                    Yield sr.ReadLine

                End While

                Me._streamReader = Nothing

            End Using

        End Function

    End Class

End Namespace
