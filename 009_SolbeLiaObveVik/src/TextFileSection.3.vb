' Describes a delimited text file as a list data source and copies its contents into a database
' table. SynchronizeTable reads the file twice. The first pass finds the widest row and any header
' names, then resizes the DataColumnSection children to match. The second pass drops and rebuilds
' the table and inserts every data row inside one transaction. The separator comes from the
' Separator property, defaults to ";" and can be changed by "set separator" lines in the file. The
' file's timestamp serves as synchronization data and is recorded after a committed load.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

  Public Class TextFileSection
    Inherits DataFileSection

    Public Sub New(parent As DataFolderSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)

    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds a TextFile element with a fresh GUID Id and binds the cw prefix to the profile
    ''' namespace.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
      Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

      Dim xName As XName = ns.GetName("TextFile")
      Dim xId As XName = XNamespace.None.GetName("Id")
      Dim xCwNamespace As XName = XNamespace.Xmlns.GetName("cw")
      Return New XElement(xName,
                          New XAttribute(xId, Guid.NewGuid.ToString),
                          New XAttribute(xCwNamespace, ns)
                          )

    End Function

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property TreatFirstRowAsColumnHeaders As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("TreatFirstRowAsColumnHeaders").TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)("TreatFirstRowAsColumnHeaders").TypedValue = value
      End Set
    End Property

    '''<summary>
    ''' The file format separator
    ''' </summary>
    <IsEditableProperty> _
    <Category("Behavior")> _
    Public Property Separator() As String
      Get
        Return Me.Property("Separator").Value
      End Get
      Set
        Me.Property("Separator").Value = Value
      End Set
    End Property

    ''' <summary>
    ''' Splits one line into cells. A cell that opens with a quote runs to the next
    ''' quote-plus-delimiter, so delimiters inside it are kept: for a;"b;c";d with ";" the cells are
    ''' a, b;c and d. An empty line gives one empty cell, an empty delimiter gives the whole line,
    ''' and a trailing delimiter adds no empty cell.
    ''' </summary>
    Private Shared Iterator Function SplitLine(line As String, delimiter As String) As IEnumerable(Of String)

      If String.IsNullOrEmpty(line) Then
        Yield String.Empty
        Return
      End If

      If String.IsNullOrEmpty(delimiter) Then
        Yield line
        Return
      End If

      Dim plainDelimiter = delimiter
      Dim quotedDelimiter = """" & delimiter
      Dim start As Integer = 0
      Dim cellStart As Integer = 0
      Do

        If line(start) = """"c Then
          delimiter = quotedDelimiter
          cellStart = start + 1
        Else
          delimiter = plainDelimiter
          cellStart = start
        End If
        Dim I = line.IndexOf(delimiter, cellStart)
        If I < 0 Then
          Dim lastCell = line.Substring(cellStart)
          ' Only a last cell that opened with a quote loses its closing quote, so a quoted final
          ' cell such as "x" comes out as x.
          If cellStart > start AndAlso lastCell.EndsWith("""") Then
            lastCell = lastCell.Substring(0, lastCell.Length - 1)
          End If
          Yield lastCell
          Exit Do
        End If
        Yield line.Substring(cellStart, I - cellStart)
        start = I + delimiter.Length

      Loop While start < line.Length


    End Function

    Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides Function GetSynchronizationData() As String

      If Me.FileName Is Nothing Then
        Return String.Empty
      End If

      Return GetFileTimeStamp(Me.FileName.FullName)
    End Function

    Public Overrides Sub SynchronizeTable(cancellationToken As CancellationToken)

      If cancellationToken.IsCancellationRequested Then
        Return
      End If


      If Me.FileName Is Nothing Then
        Return
      End If

      Dim fullFileName = Me.FileName.FullName

      If String.IsNullOrEmpty(fullFileName) Then
        Return
      End If

      Dim rootPath As String = Me.FileName.DirectoryName

      ' A file name with no directory falls back to the parent folder's path.
      If String.IsNullOrEmpty(rootPath) Then
        rootPath = DirectCast(Me.Parent, DataFolderSection).Path.FullName
      End If

      ' An empty path throws only for a profile that was never saved; otherwise the existence
      ' check below reports the file.
      If String.IsNullOrEmpty(rootPath) AndAlso RootSection.Profile.DocumentIsNewAndHasNotYetBeenSaved() Then
        Throw New InvalidOperationException("Unable to syncrhonize schema: profile is not saved.")
      End If

      If Not IO.File.Exists(fullFileName) Then
        Throw New FileNotFoundException(String.Format("File not found: {0}", fullFileName))
      End If

      ' Learn how many
      Dim columnCount As Integer = 0
      Dim columnNames As String() = Nothing

      Dim lineSeparator = Me.Separator
      ' Read as a text file
      Using stream As StreamReader = New StreamReader(fullFileName, Encoding.Default, True)

        Dim line As String = stream.ReadLine
        Dim lineNumber = 0

        If String.IsNullOrEmpty(lineSeparator) Then
          lineSeparator = ";"
        End If

        Do While line IsNot Nothing

          If cancellationToken.IsCancellationRequested Then
            Return
          End If
          ' See if there is a special line holding control data. Do this any time, but ONLY change values.  

          If line.ToLower.StartsWith("set separator ") Then
            ' Control lines may appear anywhere and, with or without a leading apostrophe, only
            ' change the separator: "Set Separator ," gives ",". They are lowercased and
            ' space-trimmed, and they do not count as rows.
            lineSeparator = line.ToLower.Substring("set separator ".Length).Trim(" "c)
          ElseIf line.ToLower.StartsWith("'set separator ") Then
            lineSeparator = line.ToLower.Substring("'set separator ".Length).Trim(" "c)
          ElseIf (TreatFirstRowAsColumnHeaders Or line.StartsWith("'")) And lineNumber = 0 Then

            ' We have an opportunity to take the last names of the columns

            columnNames = SplitLine(line, lineSeparator).ToArray

            ' A header is taken only while lineNumber is 0, and a line starting with an apostrophe
            ' counts as one even when the header option is off. The apostrophe is removed from the
            ' first name, so 'Name;Width gives Name and Width.
            If line.StartsWith("'") Then
              columnNames(0) = columnNames(0).Substring(1)
            End If

            ' columnCount ends as the widest of the header and all data rows: two header names and
            ' a three-cell row give three columns.
            If columnCount < columnNames.Count Then columnCount = columnNames.Count

            lineNumber = lineNumber + 1
          ElseIf Not (line.StartsWith("'") Or line.Trim.Equals(String.Empty)) Then

            Dim cells As String() = SplitLine(line, lineSeparator).ToArray

            If columnCount < cells.Count Then columnCount = cells.Count
            lineNumber = lineNumber + 1
          End If


          line = stream.ReadLine
        Loop



      End Using

      ' Surplus columns are removed from the end. Missing ones are added and named from the
      ' header, or as "Column n" with a 1-based n, so the third becomes "Column 3".
      If Children.Count > columnCount Then

        Do While Children.Count <> columnCount
          Children.Last.Remove()
        Loop

      Else
        For I = Children.Count To columnCount - 1
          Dim child = AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection, Nothing, Nothing)

          If columnNames Is Nothing OrElse columnNames.Count <= I Then
            child.Name = "Column " & (I + 1)
          Else
            child.Name = columnNames(I)
          End If

        Next
      End If

      ' Existing columns also take the trimmed header names; columnCount is at least the header
      ' length, so each index has a child.
      If columnNames IsNot Nothing Then

        ' We should correct the column names

        For I = 1 To columnNames.Count
          ' Now do the rename
          Dim child As DataColumnSection = DirectCast(Me.Children.Item(I - 1), DataColumnSection)
          child.Name = columnNames(I - 1).Trim
        Next
      End If

      ' insert the values
      Using connection As IDbConnection = RootSection.Lists.OpenConnection

        Using trans As IDbTransaction = connection.BeginTransaction

          Using dropTableCommand As IDbCommand = connection.CreateCommand
            ' The table named by the section Id, with embedded quotes doubled, is dropped so every
            ' sync rebuilds it from scratch.
            dropTableCommand.CommandText = "drop table if exists """ & Id.Replace("""", """""") & """"
            dropTableCommand.ExecuteNonQuery()
          End Using

          VerifyTableExists(connection)


          Using insertCommand As IDbCommand = CreateInsertCommand(connection)
            Dim lineNumber = 0
            Using stream As StreamReader = New StreamReader(fullFileName, Encoding.Default, True)

              Dim line As String = stream.ReadLine
              ' With the header option on, the first line after any leading control lines is skipped.
              If lineNumber = 0 And TreatFirstRowAsColumnHeaders Then
                Do While line IsNot Nothing AndAlso (line.ToLower.StartsWith("set separator ") OrElse line.ToLower.StartsWith("'set separator "))
                  line = stream.ReadLine
                Loop
                line = stream.ReadLine
              End If

              ' This pass uses the separator left after the first pass and does not re-read
              ' control lines, so a separator change partway through applies to the whole file.
              Do While line IsNot Nothing

                ' Returning here leaves the transaction uncommitted and skips the timestamp
                ' update.
                If cancellationToken.IsCancellationRequested Then
                  Return
                End If

                ' Blank lines, control lines and lines starting with a quote are not inserted.
                If Not String.IsNullOrEmpty(line.Trim) And Not line.StartsWith("'") And Not line.ToLower.StartsWith("set separator ") Then

                  Dim columns As String() = SplitLine(line, lineSeparator).ToArray

                  ' Each insert parameter takes the trimmed cell at its index, or Nothing when the
                  ' cell is missing or blank; cells beyond the parameter count are dropped. With
                  ' three parameters, "a; ;c" inserts a, Nothing and c.
                  For i = 0 To insertCommand.Parameters.Count - 1
                    Dim parameter = DirectCast(insertCommand.Parameters.Item(i), IDbDataParameter)
                    If columns.Count > i AndAlso columns(i).Trim.Length > 0 Then
                      parameter.Value = columns(i).Trim
                    Else
                      parameter.Value = Nothing
                    End If
                  Next

                  insertCommand.ExecuteNonQuery()
                End If
                line = stream.ReadLine
              Loop

              lineNumber = lineNumber + 1
            End Using


          End Using

          ' Commits only after every row is inserted.
          trans.Commit()
        End Using


        connection.Close()

      End Using

      ' The new timestamp is stored only after a full, committed load.
      UpdateSynchronizationData()

    End Sub
  End Class

End Namespace
