' Describes data file sections. TextFileSection reads a delimited text file in two passes. The
' first pass settles the separator and the widest row, then grows or trims the DataColumnSection
' children to that width and names them from a header row. The second pass drops the table named
' by Id, runs VerifyTableExists and CreateInsertCommand on the updated children, and inserts every
' data row in one transaction. XmlFileSection only supplies its element and reports itself as not
' built-in.
Imports System.ComponentModel
Imports System.Threading

Imports SolbeLia.Interfaces.Cad

Imports <xmlns:cw="http://www.vendor.example/Schemas/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class TextFileSection

        Inherits DataFileSection

#Region "Constructors"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parent">The parent object according the driving data.</param>
        Public Sub New(parent As DataFolderSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "Profile Section Methods"

        ''' <summary>
        ''' Creates the xml element for the section.
        ''' </summary>
        ''' <returns>XElement</returns>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:TextFile Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        <Category("Behavior")>
        <IsEditableProperty()>
        Public Property [TreatFirstRowAsColumnHeaders] As Boolean
            Get
                Return TypedProperty(Of Boolean)("TreatFirstRowAsColumnHeaders").TypedValue
            End Get
            Set(ByVal value As Boolean)
                TypedProperty(Of Boolean)("TreatFirstRowAsColumnHeaders").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' An empty value makes SynchronizeTable fall back to ";". A "set separator" line in the
        ''' file overrides it in lower case.
        ''' </summary>
        <IsEditableProperty()>
        <Category("Behavior")>
        Public Property [Separator] As String
            Get
                Return [Property]("Separator").Value
            End Get
            Set(ByVal value As String)
                [Property]("Separator").Value = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Splits on the separator, with a field that opens with a quote ending at
        ''' quote-plus-separator. For `a;"b;c";d` and ";" it yields a, then b;c (from index 3 up to
        ''' the `";` at 6), then d. A trailing separator adds no empty field, and an empty line
        ''' yields one empty string.
        ''' </summary>
        Private Shared Iterator Function SplitLine(line As String, separator As String) As IEnumerable(Of String)
            If String.IsNullOrEmpty(line) Then
                Yield String.Empty
                Return
            ElseIf String.IsNullOrEmpty(separator) Then
                Yield line
            Else
                Dim s = separator
                Dim limiter = """" & separator
                Dim pos = 0
                Dim index = 0
                Do
                    ' Each field chooses its own terminator. When it starts with a quote, the
                    ' quote is skipped and the field ends at quote-plus-separator.
                    If line(pos) = """"c Then
                        separator = limiter
                        index = pos + 1
                    Else
                        separator = s
                        index = pos
                    End If
                    Dim i = line.IndexOf(separator, index)
                    If i < 0 Then
                        Dim last = line.Substring(index)
                        ' If a quoted last field has no terminator, as in `"x"`, only its closing
                        ' quote is dropped, giving x.
                        If separator = limiter AndAlso last.EndsWith("""") Then last = last.Substring(0, last.Length - 1)
                        Yield last
                        Exit Do
                    End If
                    Yield line.Substring(index, i - index)
                    ' This moves past the whole terminator, so after a quoted field it steps over
                    ' both the quote and the separator.
                    pos = i + separator.Length
                Loop While pos < line.Length
            End If
        End Function

        ''' <summary>
        ''' Returns quietly when cancelled or when no file is set. It throws when the file is
        ''' missing, or when no directory is known and the document is new and unsaved.
        ''' </summary>
        Public Overrides Sub SynchronizeTable(cancellationToken As CancellationToken)

            If cancellationToken.IsCancellationRequested Then Return

            If FileName Is Nothing Then Return

            Dim fileNameString = FileName.FullName
            If String.IsNullOrEmpty(fileNameString) Then Return

            Dim directoryName As String = FileName.DirectoryName

            ' A file name without a directory is read relative to the parent folder section's
            ' path.
            If String.IsNullOrEmpty(directoryName) Then directoryName = DirectCast(Me.Parent, DataFolderSection).Path.FullName

            If String.IsNullOrEmpty(directoryName) Then
                If (RootSection.Profile.DocumentIsNewAndHasNotYetBeenSaved) Then
                    Throw New InvalidOperationException("Unable to syncrhonize schema: profile is not saved.")
                End If
            End If

            If Not System.IO.File.Exists(fileNameString) Then Throw New IO.FileNotFoundException(String.Format("File not found: {0}", fileNameString))
            Dim linecount = 0
            Dim firstline As String() = Nothing
            Dim s As String = Separator
            ' A byte order mark in the file overrides the system default encoding.
            Using r = New IO.StreamReader(fileNameString, System.Text.Encoding.Default, True)
                Dim line = r.ReadLine
                Dim i = 0

                If String.IsNullOrEmpty(s) Then s = ";"
                While line IsNot Nothing
                    If cancellationToken.IsCancellationRequested Then Return
                    ' A separator line may appear anywhere. The last one read in this pass is used
                    ' for every row in the second pass.
                    If line.ToLower.StartsWith("set separator ") Then
                        s = line.ToLower.Substring("set separator ".Length).Trim
                    ElseIf line.ToLower.StartsWith("'set separator ") Then
                        s = line.ToLower.Substring("'set separator ".Length).Trim
                    ElseIf (TreatFirstRowAsColumnHeaders Or line.StartsWith("'")) And i = 0 Then
                        firstline = SplitLine(line, s).ToArray
                        If line.StartsWith("'") Then
                            firstline(0) = firstline(0).Substring(1)
                        End If
                        ' linecount keeps the widest field count seen. Header, data rows of 2 and
                        ' 4 fields, and a 3-field header all give 4.
                        If linecount < firstline.Count Then linecount = firstline.Count
                        i += 1
                    ElseIf Not (line.StartsWith("'") Or line.Trim.Equals(String.Empty)) Then
                        Dim row = SplitLine(line, s).ToArray
                        If linecount < row.Count Then linecount = row.Count
                        i += 1
                    End If
                    line = r.ReadLine
                End While
            End Using

            ' Surplus columns are removed from the end, so the earlier columns keep their
            ' position.
            If Me.Children.Count > linecount Then
                While Me.Children.Count <> linecount
                    Me.Children.Last.Remove()
                End While
            Else
                ' Only the missing columns are added. With 2 existing children, linecount 4 and a
                ' 3-name header, child 2 is named from the header and child 3 becomes "Column 4".
                For i = Me.Children.Count To linecount - 1
                    Dim newColumn = Me.AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection, Nothing)
                    If firstline Is Nothing OrElse firstline.Count - 1 < i Then
                        newColumn.Name = "Column " & (i + 1)
                    Else
                        newColumn.Name = firstline(i)
                    End If
                Next
            End If

            ' Existing columns are renamed from the header too. The header is never wider than
            ' linecount, so every index is valid.
            If firstline IsNot Nothing Then
                For i = 1 To firstline.Count
                    Dim column = DirectCast(Me.Children.Item(i - 1), DataColumnSection)
                    column.Name = firstline(i - 1).Trim
                Next
            End If

            Using connection = RootSection.Lists.OpenConnection()
                Using tx = connection.BeginTransaction()
                    Using command = connection.CreateCommand()
                        ' The Id is quoted as an SQL identifier with inner quotes doubled, so an
                        ' Id of a"b becomes "a""b".
                        command.CommandText = String.Concat("drop table if exists """, Id.Replace("""", """"""), """")
                        command.ExecuteNonQuery()
                    End Using

                    ' The table is dropped and recreated here, after the columns are settled, so
                    ' the insert command matches the current children.
                    Me.VerifyTableExists(connection)

                    Using insert = Me.CreateInsertCommand(connection)
                        Dim count = 0
                        Using r = New IO.StreamReader(fileNameString, System.Text.Encoding.Default, True)
                            Dim line = r.ReadLine
                            ' count is still 0 here, so with headers on the separator lines before the
                            ' header and the header line itself are skipped. A header taken from a '
                            ' line is skipped as a comment below.
                            If count = 0 And TreatFirstRowAsColumnHeaders Then
                                While line IsNot Nothing AndAlso (line.ToLower.StartsWith("set separator ") OrElse line.ToLower.StartsWith("'set separator "))
                                    line = r.ReadLine
                                End While
                                If line IsNot Nothing Then line = r.ReadLine
                            End If
                            While line IsNot Nothing
                                ' Cancelling at this point returns before Commit, so the rows are
                                ' never committed.
                                If cancellationToken.IsCancellationRequested Then Return
                                ' Comment lines, including "'set separator", start with a quote
                                ' mark and are skipped along with blank and separator lines.
                                If Not String.IsNullOrEmpty(line.Trim) And Not line.StartsWith("'") And Not line.ToLower.StartsWith("set separator ") Then
                                    Dim row = SplitLine(line, s).ToArray
                                    ' Parameters are filled by position with trimmed fields, and
                                    ' missing or blank fields become Nothing. A row of a, blank, x
                                    ' with four parameters gives a, Nothing, x, Nothing.
                                    For i = 0 To insert.Parameters.Count - 1
                                        Dim parameter = DirectCast(insert.Parameters.Item(i), IDbDataParameter)
                                        If row.Count > i AndAlso row(i).Trim.Length > 0 Then
                                            parameter.Value = row(i).Trim
                                        Else
                                            parameter.Value = Nothing
                                        End If
                                    Next

                                    insert.ExecuteNonQuery()
                                End If
                                line = r.ReadLine
                            End While

                            count += 1
                        End Using
                    End Using
                    ' Every insert shares the transaction with the drop, so the new table and its
                    ' rows are committed together.
                    tx.Commit()
                End Using
                connection.Close()
            End Using
        End Sub

#End Region

    End Class

    Public Class XmlFileSection

        Inherits DataFileSection

#Region "Constructors"

        Public Sub New(parent As DataFolderSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As System.Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Always False, unlike the built-in columns section.
        ''' </summary>
        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Profile Section Methods"

        ''' <summary>
        ''' Each new element gets a fresh Guid as its Id, which the text variant also uses as its
        ''' table name.
        ''' </summary>
        Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
            Return <cw:XmlFile Id=<%= Guid.NewGuid().ToString() %>/>
        End Function

#End Region

    End Class

End Namespace
