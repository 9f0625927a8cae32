' Loads a delimited text file into a data table. SynchronizeTable reads the file twice. The first
' pass finds the widest row, the header names and any separator directives. The column child
' sections are then grown or trimmed to that width. The second pass drops and refills the table
' named by the section's Id inside one transaction. SplitLine does the field splitting for both
' passes, and GetSynchronizationData reports the file's time stamp.
Imports System.IO
Imports System.Text
Imports <xmlns="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class TextFileSection
        Inherits DataFileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <TextFile Id=<%= Guid.NewGuid.ToString %>></TextFile>
        End Function

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property TreatFirstRowAsColumnHeaders As Boolean
            Get
                Return TypedProperty(Of Boolean)("TreatFirstRowAsColumnHeaders").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("TreatFirstRowAsColumnHeaders").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property Separator As String
            Get
                Return [Property]("Separator").Value
            End Get
            Set(value As String)
                [Property]("Separator").Value = value
            End Set
        End Property

        <IsMultipleChoiceProperty>
        <PropertyCategory("Behavior")>
        Public Property Encoding As String
            Get
                Return [Property]("Encoding").Value
            End Get
            Set(value As String)
                [Property]("Encoding").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Offers a Nothing entry first, then every encoding name the runtime knows, in name order.
        ''' Choosing Nothing leaves Encoding empty, which SynchronizeTable treats as auto-detect.
        ''' </summary>
        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "Encoding" Then
                Dim encodings = Text.Encoding.GetEncodings.OrderBy(Function(e) e.Name)
                Return (New String() {Nothing}).Concat(encodings.Select(Function(e) e.Name))
            Else
                Return MyBase.GetPotentialValuesFor(prop)
            End If
        End Function

        ''' <summary>
        ''' Splits one line into fields. An empty line yields one empty field, and an empty
        ''' separator yields the whole line. A field that starts with a double quote runs to the
        ''' next quote-plus-separator pair, so separators inside it are kept. Example with ';' and
        ''' a;"b;c";d: 'a' ends at index 1. The quoted field starts at 3 and stops at the quote at
        ''' 6, giving b;c. Then 'd' finds no separator and is the last field.
        ''' </summary>
        Private Shared Iterator Function SplitLine(line As String, separator As String) As IEnumerable(Of String)
            If String.IsNullOrEmpty(line) Then
                Yield String.Empty
                Exit Function
            End If
            If String.IsNullOrEmpty(separator) Then
                Yield line
                Exit Function
            End If
            ' The separator parameter is reassigned for each field below, so the caller's value is
            ' kept in sep.
            Dim sep = separator

            Dim quoteSep = """" & separator


            Dim startIdx = 0
            Dim effStartIdx As Integer

            Do
                If line(startIdx) = """"c Then
                    separator = quoteSep
                    effStartIdx = startIdx + 1
                Else
                    separator = sep
                    effStartIdx = startIdx
                End If
                Dim endIdx = line.IndexOf(separator, effStartIdx)

                If endIdx < 0 Then
                    Dim lastField = line.Substring(effStartIdx)
                    ' A quoted last field has no closing separator to stop at, so its closing
                    ' quote is cut here: "x" yields x.
                    If effStartIdx > startIdx AndAlso lastField.EndsWith("""") Then lastField = lastField.Substring(0, lastField.Length - 1)
                    Yield lastField
                    Exit Do
                Else
                    Yield line.Substring(effStartIdx, endIdx - effStartIdx)
                End If

                ' Steps past the separator, which is two characters for a quote plus ';'. A
                ' trailing separator makes startIdx equal the line length, which ends the loop
                ' without yielding an empty field.
                startIdx = endIdx + separator.Length
            Loop While startIdx < line.Length
        End Function


        Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string when no file is set. Otherwise it returns whatever
        ''' GetFileTimeStamp gives for the full path.
        ''' </summary>
        Public Overrides Function GetSynchronizationData(
            serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer) As String
            If Me.FileName Is Nothing Then
                Return String.Empty
            Else
                Return GetFileTimeStamp(Me.FileName.FullName)
            End If
        End Function

        Private Shared Function GetEncoding(fileName As String) As System.Text.Encoding
            Dim buf(4) As Byte
            Using st = New FileStream(fileName, FileMode.Open, FileAccess.Read)
                st.Read(buf, 0, 4)
            End Using

            ' Peek makes the reader read the start of the file, so CurrentEncoding reflects any
            ' byte order mark. Without a mark it stays Encoding.Default.
            Using st = New StreamReader(fileName, System.Text.Encoding.Default, True)
                st.Peek()
                Return st.CurrentEncoding
            End Using

        End Function

        Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken,
            serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer)

            ' A cancelled token or a missing file name returns before the column sections or the
            ' table are touched.
            If cancellationToken.IsCancellationRequested Then Exit Sub

            If Me.FileName Is Nothing Then Exit Sub
            Dim textFileName = Me.FileName.FullName
            If String.IsNullOrEmpty(textFileName) Then Exit Sub

            Dim directoryName = Me.FileName.DirectoryName
            ' A file name without a directory falls back to the parent's path. CType throws if the
            ' parent is not a DataFolderSection.
            If String.IsNullOrEmpty(directoryName) Then directoryName = CType(Me.Parent, DataFolderSection).Path.FullName

            ' Only an empty directory combined with a profile that has never been saved is an
            ' error.
            If String.IsNullOrEmpty(directoryName) AndAlso Me.RootSection.Profile.DocumentIsNewAndHasNotYetBeenSaved Then
                Throw New InvalidOperationException("Unable to syncrhonize schema: profile is not saved.")
            End If

            If Not File.Exists(textFileName) Then
                Throw New FileNotFoundException(String.Format("File not found: {0}", textFileName))
            End If

            Dim maxNumColumns = 0
            Dim headers As String()
            Dim sep As String = Nothing

            sep = Me.Separator
            ' An empty Encoding property means Encoding.Default with byte order mark detection. A
            ' named encoding is used as is with detection off, and Encoding.GetEncoding throws for
            ' an unknown name.
            Dim textEncoding = System.Text.Encoding.Default
            Dim encodingAutoDetect As Boolean = True
            If Not String.IsNullOrEmpty(Me.Encoding) Then
                textEncoding = Text.Encoding.GetEncoding(Me.Encoding)
                encodingAutoDetect = False
            End If

            Using st = New StreamReader(textFileName, textEncoding, encodingAutoDetect)
                Dim et = st.CurrentEncoding
                Dim line = st.ReadLine()
                Dim rowIndex = 0
                ' An empty Separator property falls back to ';', and that value carries into the
                ' second pass.
                If String.IsNullOrEmpty(sep) Then sep = ";"
                Do Until line Is Nothing
                    If cancellationToken.IsCancellationRequested Then Exit Sub

                    ' Directive lines, matched case-insensitively with or without a leading quote,
                    ' switch the separator for the lines after them. The value is taken from the
                    ' lowercased line with surrounding spaces trimmed.
                    If line.ToLower.StartsWith("set separator ") Then
                        sep = line.ToLower.Substring("set separator ".Length).Trim(" "c)
                    ElseIf line.ToLower.StartsWith("'set separator ") Then
                        sep = line.ToLower.Substring("'set separator ".Length).Trim(" "c)
                    ElseIf ((
                                TreatFirstRowAsColumnHeaders = True) Or (line.StartsWith("'"))) And (rowIndex = 0) Then
                        ' The first counted line becomes the header when
                        ' TreatFirstRowAsColumnHeaders is set or when the line starts with a
                        ' quote. The quote is dropped from the first name, so 'Id;Name gives Id
                        ' and Name.
                        headers = SolbeLia.ObveVik.TextFileSection.SplitLine(line, sep).ToArray
                        If line.StartsWith("'") Then
                            headers(0) = headers(0).Substring(1)
                        End If
                        If maxNumColumns < headers.Count Then maxNumColumns = headers.Count
                        ' rowIndex counts both header and data rows, so only the first such row
                        ' can become the header.
                        rowIndex += 1
                    Else
                        If Not (line.StartsWith("'") Or line.Trim.Equals(String.Empty)) Then
                            'comment lines and empty lines should not be treated as columns since the user cant change this behavior
                            Dim rowColumns = SolbeLia.ObveVik.TextFileSection.SplitLine(line, sep).ToArray
                            ' maxNumColumns ends as the widest row, header included. A 2-field
                            ' header followed by a 3-field row gives 3.
                            If maxNumColumns < rowColumns.Count Then maxNumColumns = rowColumns.Count
                            rowIndex += 1
                        End If
                    End If

                    line = st.ReadLine
                Loop
            End Using

            ' Matches the column sections to maxNumColumns. Surplus sections are removed from the
            ' end. Missing ones are added and named from the header, or as Column n counting from
            ' 1. With two headers and three columns, the third is named Column 3.
            If Me.Children.Count > maxNumColumns Then
                Do Until Me.Children.Count = maxNumColumns
                    Me.Children.Last.Remove()
                Loop
            Else
                For col = Me.Children.Count To maxNumColumns - 1
                    Dim section = Me.AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection)
                    If (headers Is Nothing) OrElse (headers.Count - 1 < col) Then
                        section.Name = "Column " & col + 1
                    Else
                        section.Name = headers(col)
                    End If
                Next
            End If

            ' Existing columns also take the trimmed header names. The index stays in range
            ' because maxNumColumns already counted the header row.
            If headers IsNot Nothing Then
                For i = 1 To headers.Count
                    DirectCast(Me.Children(i - 1), DataColumnSection).Name = headers(i - 1).Trim
                Next
            End If

            Using conn = Me.RootSection.Lists.OpenConnection()
                Using tx = conn.BeginTransaction()
                    Using cmd = conn.CreateCommand
                        ' The section Id becomes a quoted SQL identifier with embedded quotes
                        ' doubled. The old table is dropped, so each run reloads every row.
                        cmd.CommandText = "drop table if exists " & """" & Me.Id.Replace("""", """""") & """"
                        cmd.ExecuteNonQuery()
                    End Using
                    Me.VerifyTableExists(conn)
                    Using cmd = Me.CreateInsertCommand(conn)
                        Dim rowCount = 0
                        Using st = New StreamReader(textFileName, textEncoding, encodingAutoDetect)

                            ' This pass reuses sep as it was left at the end of the first pass.
                            ' Every data line is therefore split with the last separator directive
                            ' in the file, or with the property value or ';' if there was none.
                            Dim line = st.ReadLine()
                            ' rowCount is still 0 here, so this skips the separator lines before
                            ' the header and the header row. A header taken from a line starting
                            ' with a quote is skipped by the comment check below instead.
                            If (rowCount = 0) And Me.TreatFirstRowAsColumnHeaders Then
                                Do While line IsNot Nothing AndAlso (line.ToLower.StartsWith("set separator ") Or line.ToLower.StartsWith("'set separator "))
                                    line = st.ReadLine
                                Loop
                                If line IsNot Nothing Then line = st.ReadLine
                            End If
                            Do Until line Is Nothing
                                ' Leaving here skips Commit, so the new rows are not committed and
                                ' the synchronization data is not updated.
                                If cancellationToken.IsCancellationRequested Then Exit Sub

                                ' Blank lines, lines starting with a quote and unquoted separator
                                ' directives are not inserted.
                                If (Not String.IsNullOrEmpty(line.Trim)) And (Not line.StartsWith("'")) And (Not line.ToLower.StartsWith("set separator ")) Then
                                    Dim colvalues = SolbeLia.ObveVik.TextFileSection.SplitLine(line, sep).ToArray
                                    ' Values are matched to parameters by position. A missing or
                                    ' blank value is set to Nothing, and values beyond the
                                    ' parameter count are dropped.
                                    For i = 0 To cmd.Parameters.Count - 1
                                        Dim p = DirectCast(cmd.Parameters(i), IDbDataParameter)
                                        If colvalues.Count > i AndAlso colvalues(i).Trim.Length > 0 Then
                                            p.Value = colvalues(i).Trim
                                        Else
                                            p.Value = Nothing
                                        End If
                                    Next
                                    cmd.ExecuteNonQuery()
                                End If
                                line = st.ReadLine
                            Loop
                            rowCount += 1
                        End Using
                    End Using
                    tx.Commit()
                End Using
                conn.Close()
            End Using

            ' Reached only after the transaction has been committed.
            Me.UpdateSynchronizationData(serviceContainer)

        End Sub

    End Class
End Namespace
