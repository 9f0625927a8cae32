' Reads a delimited text file into a DataTable and serializes its own settings to XML. FillTable
' resolves the file path, then walks the file line by line: separator directives change the
' separator, comment and blank lines are skipped, and every other line becomes one row split into
' cells, with columns and rows added as needed. The separator is shared state, so a directive read
' from the file stays in effect after FillTable and is what ToXml writes out. GetEncoding and
' GetEncodingFromByteOrderMark pick an encoding by matching a file's leading bytes against known
' byte order marks.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml
Imports SolbeLia.Library.Diagnostics
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Represents a text file that can provide data to a <c>DataSource</c>.
''' </summary>
''' <remarks></remarks>
Public Class TextFile
    Inherits DataFile

    ''' <summary>
    ''' Each character of the separator is its own delimiter because FillTable splits on its char
    ''' array, so ";," splits on either character.
    ''' </summary>
    Private _separator As String = "="
    ''' <summary>
    ''' Gets/Sets the character that separates the table columns.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Separator() As String
        Get
            Return _separator
        End Get
        Set(ByVal value As String)
            _separator = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the table with the data retrieved from the file.
    ''' </summary>
    ''' <param name="table">The table to be filled.</param>
    ''' <returns>True if the table was filled with data, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Overrides Function FillTable(ByVal table As DataTable, ByVal fillData As Boolean) As Boolean
        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        ' Clear removes rows but keeps columns, so existing columns are reused and only extra
        ' cells add new ones.
        table.Clear()

        Dim shortName As String = Path.GetFileName(Me.FileName)

        If Not String.IsNullOrEmpty(shortName) Then
            Dim dir As String = Path.GetDirectoryName(Me.FileName)
            If String.IsNullOrEmpty(dir) Then
                ' A bare file name falls back to the data source's directory; DirectCast throws if
                ' DataSource is not a FileSystemDataSource.
                dir = DirectCast(Me.DataSource, FileSystemDataSource).DirectoryName
            End If
            If Not dir.EndsWith(Path.DirectorySeparatorChar) Then
                dir &= Path.DirectorySeparatorChar
            End If

            If Not File.Exists(dir & shortName) Then
                ' A missing file returns False with the table already emptied.
                Return False
            End If

            ' A byte order mark in the file overrides Encoding.Default because detection is
            ' switched on.
            Using Reader As New StreamReader(dir & shortName, Encoding.Default, True)
            Dim line As String
            line = Reader.ReadLine()

            Dim i As Integer = 0

            While line Is Nothing = False
                ' Directives match case-insensitively, with or without a leading quote, and apply
                ' to the lines after them; "SET SEPARATOR  | " gives "|".
                If line.ToLower.StartsWith("set separator ") Then
                    _separator = line.Substring("set separator ".Length).Trim(" "c)
                ElseIf line.ToLower.StartsWith("'set separator ") Then
                    _separator = line.Substring("'set separator ".Length).Trim(" "c)
                ElseIf line.StartsWith("'") Or line.Trim.Equals(String.Empty) Then
                Else
                    'If the datarow is missing, add it
                    If fillData AndAlso i > table.Rows.Count - 1 Then
                        ' i counts data lines only, so the third data line (i = 2) adds a row when
                        ' the table holds two.
                        table.Rows.Add(New Object() {})
                    End If

                    ' With the default "=", the line "a = b" splits into "a " and " b", stored as
                    ' "a" and "b".
                    Dim values As String() = line.Split(_separator.ToCharArray)
                    Dim j As Integer = 0
                    Dim value As String
                    For Each value In values
                        'Add a column if the file has more columns than the table
                        If j > table.Columns.Count - 1 Then
                            Dim column As New CustomDataColumn
                            table.Columns.Add(column)
                        End If
                        If fillData Then
                            table.Rows(i)(j) = value.Trim
                        End If
                        j = j + 1
                    Next
                    i = i + 1
                End If
                line = Reader.ReadLine
            End While
            Reader.Close()
            End Using
        End If

        Return True
    End Function

    Private Function GetEncoding(ByVal fileStream As FileStream) As Encoding
        ' Byte(3) has upper bound 3, so the array holds four bytes; the stream position is
        ' restored after reading them.
        Dim byteOrderMark = New Byte(3) {}
        Dim currentPosition As Long = fileStream.Position

        If fileStream.CanSeek Then
            fileStream.Seek(0, SeekOrigin.Begin)
            fileStream.Read(byteOrderMark, 0, 4)
            fileStream.Seek(currentPosition, SeekOrigin.Begin)
        Else
            GetEncoding = Encoding.ASCII
        End If

        GetEncoding = GetEncodingFromByteOrderMark(byteOrderMark)

    End Function

    Private Function GetEncodingFromByteOrderMark(ByVal byteOrderMark() As Byte) As Encoding
        If byteOrderMark Is Nothing Then
            Throw New ArgumentNullException("byteOrderMark")
        End If

        Dim encodings = New Dictionary(Of Encoding, Byte())()

        encodings.Add(Encoding.UTF8, New Byte(2) {&HEF, &HBB, &HBF})
        encodings.Add(Encoding.BigEndianUnicode, New Byte(1) {&HFE, &HFF})
        encodings.Add(Encoding.Unicode, New Byte(1) {&HFF, &HFE})
        encodings.Add(Encoding.UTF32, New Byte(3) {&HFF, &HFE, &H0, &H0})
        encodings.Add(Encoding.UTF7, New Byte(2) {&H2B, &H2F, &H76})

        For Each kvp As KeyValuePair(Of Encoding, Byte()) In encodings
            Dim prolog As Byte() = kvp.Value
            Dim bom = New Byte(prolog.Length - 1) {}
            ' byteOrderMark needs at least four bytes, the longest prefix, or Array.Copy throws.
            Array.Copy(byteOrderMark, bom, prolog.Length)
            If prolog.SequenceEqual(bom) Then
                StructuredTraceSource.Instance.TraceInformation(String.Format("Encoding identified as {0}", kvp.Key))
                ' The first prefix that matches wins; if none matches, ASCII is returned.
                Return kvp.Key
            End If
        Next

        Return Encoding.ASCII
    End Function

    ''' <summary>
    ''' Serializes the object to XML representation.
    ''' </summary>
    ''' <returns>An XElement object that represents the object.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToXml() As System.Xml.Linq.XElement
        ' Separator is the current value, which a directive in the file may have changed during
        ' FillTable.
        Dim e As XElement = <data:TextFile
                                    Id=<%= Me.Id %>
                                    Name=<%= Me.Name %>
                                    Description=<%= Me.Description %>
                                    FileName=<%= Me.FileName %>
                                    DataTableRef=<%= Me.TableRef %>
                                    Separator=<%= Me.Separator %>/>

        Return e
    End Function

End Class
