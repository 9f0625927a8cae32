' Loads a delimited text file into this data-file section. A first pass over the file settles the
' column count and any header names. The DataColumnSection children are then trimmed, grown and
' renamed to match. After dropping the table named by Id, a second pass runs the insert command
' once for each data row inside one transaction. Cancellation is checked before and during both
' passes and ends the sync by returning, without an exception.
Imports System
Imports SolbeLia.Library.Common
Imports System.IO
Imports SolbeLia.Library.Settings
Imports System.Globalization
Imports System.Collections.Generic
Imports System.Text
Imports System.Xml.Linq
Imports System.Data
Imports System.Data.Common
Imports System.Threading
Imports SolbeLia.Library.Xml
Imports System.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Public Class TextFileSection
  Inherits DataFileSection

#Region "New"

  Public Sub New(parent As DataFolderSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(parent As ProfileSection, e As XElement)
    MyBase.New(parent, e)
  End Sub

  Public Sub New(parent As ProfileSection)
    MyBase.New(parent)
  End Sub

#End Region 'New

#Region "Overrides"

  Protected Overrides Function CreateElement() As XElement

    Dim sectionElement As XElement = <cw:TextFile Id="TempId"/>
    Return sectionElement

  End Function

#End Region 'Overrides

#Region "Custom Properties"

  Public Property TreatFirstRowAsColumnHeaders As Boolean
    Get
      Dim b As Boolean = False
      ' A missing or unparsable attribute leaves b False, so by default the first row is not
      ' treated as headers.
      Boolean.TryParse(Element.@TreatFirstRowAsColumnHeaders, b)
      Return b
    End Get
    Set(value As Boolean)
      Element.@TreatFirstRowAsColumnHeaders = value.ToString(CultureInfo.InvariantCulture)
    End Set
  End Property


  Public Property Separator As String
    Get
      Return Element.@Separator
    End Get
    Set(value As String)
      Element.@Separator = value
    End Set
  End Property


#End Region 'Custom Properties

#Region "Overrides"

  Private Shared Iterator Function SplitLine(line As String, delimiter As String) As IEnumerable(Of String)

    ' Each character of delimiter splits on its own, so a separator of ";," splits on either
    ' character. Quoted fields are still split at delimiters inside them. Surrounding quotes are
    ' trimmed only when the field begins with one.
    Dim items As String() = line.Split(delimiter.ToArray)
    If items IsNot Nothing Then
      For Each item In items
        If item.StartsWith(ControlChars.Quote) Then
          item = item.Trim(ControlChars.Quote)
        End If
        Yield item
      Next
    End If

  End Function


  Public Overrides Sub SynchronizeTable(cancellationToken As CancellationToken)


    If cancellationToken.IsCancellationRequested Then
      Return
    End If
    Dim fileNameOnly As String = System.IO.Path.GetFileName(FileName)
    ' A FileName without a file part skips the whole sync.
    If Not String.IsNullOrEmpty(fileNameOnly) Then

      ' The folder comes from FileName itself, else from the parent DataFolderSection's Path, else
      ' from the directory of the saved profile.
      Dim directoryName As String = System.IO.Path.GetDirectoryName(FileName)
      If String.IsNullOrEmpty(directoryName) Then
        directoryName = DirectCast(Parent, DataFolderSection).Path
      End If

      If String.IsNullOrEmpty(directoryName) Then
        If Root.Profile.DocumentIsNewAndHasNotYetBeenSaved Then
          Throw New InvalidOperationException("Unable to syncrhonize schema: profile is not saved.")
        Else
          directoryName = Root.Profile.DirectoryName
        End If
      End If

      If Not directoryName.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
        directoryName = directoryName + System.IO.Path.DirectorySeparatorChar
      End If

      If Not File.Exists(directoryName + fileNameOnly) Then
        Throw New FileNotFoundException(String.Format("File not found: {0}", directoryName + fileNameOnly))
      End If

      Dim columnCount As Integer = 0
      Dim columnNames As String() = Nothing
      Dim currentSeparator As String = Separator

      Using sr As StreamReader = New StreamReader(directoryName + fileNameOnly, System.Text.Encoding.Default, True)

        Dim line As String = sr.ReadLine
        Dim count As Integer = 0

        ' Without a configured separator, the file is read as semicolon-separated.
        If String.IsNullOrEmpty(currentSeparator) Then
          currentSeparator = ";"
        End If

        Do While Not line Is Nothing

          If cancellationToken.IsCancellationRequested Then
            Return
          End If

          If line.ToLower.StartsWith("set separator ") Then

            ' The new separator is lowercased and trimmed of spaces, and it applies to the lines
            ' that follow.
            currentSeparator = line.ToLower.Substring("set separator ".Length).Trim(" "c)

          ElseIf line.ToLower.StartsWith("'set separator ") Then

            currentSeparator = line.ToLower.Substring("'set separator ".Length).Trim(" "c)

          ElseIf (TreatFirstRowAsColumnHeaders Or line.StartsWith("'")) And count = 0 Then

            columnNames = SplitLine(line, currentSeparator).ToArray()

            If line.StartsWith("'") Then
              columnNames(0) = columnNames(0).Substring(1)
            End If

            ' columnCount ends as the widest of the header and all rows; for example, a 3-name
            ' header with a 5-field row gives 5.
            If columnCount < columnNames.Count Then
              columnCount = columnNames.Count
            End If

            count += 1

          ElseIf Not (line.StartsWith("'") Or line.Trim.Equals(String.Empty)) Then

            Dim columns As String() = SplitLine(line, currentSeparator).ToArray()

            If columnCount < columns.Count Then
              columnCount = columns.Count
            End If
            count += 1
          End If

          line = sr.ReadLine

        Loop

      End Using

      ' First verify that there are enough Columns:
      Dim column As DataColumnSection
      ' Example: with 2 existing columns, columnCount 4 and no header, "Column 3" and "Column 4"
      ' are added. With 6 existing columns, the last 2 are removed.
      If Children.Count > columnCount Then
        Do Until Children.Count = columnCount
          Children.Last.Remove()
        Loop
      Else
        For index As Integer = Children.Count To columnCount - 1 Step 1
          column = New DataColumnSection(Me)
          If columnNames Is Nothing OrElse (columnNames.Count - 1) < index Then
            column.Name = "Column " & CStr(index + 1)
          Else
            column.Name = columnNames(index)
          End If
          Me.AddChild(column, -1)
        Next
      End If

      ' Set the column names according to the header of the file (if exists.
      If columnNames IsNot Nothing Then
        ' Header names then overwrite the names of the leading columns, including columns that
        ' existed before this sync.
        For index As Integer = 1 To columnNames.Count Step 1
          column = DirectCast(Children.Item(index - 1), DataColumnSection)
          column.Name = columnNames(index - 1)
        Next
      End If


      ' Now fill in all rows:
      Using db As IDbConnection = Root.Lists.OpenConnection()

        Using transaction As IDbTransaction = db.BeginTransaction()

          Using cmd1 As IDbCommand = db.CreateCommand
            ' Embedded double quotes in Id are doubled, so it stays one quoted identifier.
            ' VerifyTableExists runs on the same connection before any insert.
            cmd1.CommandText = "drop table if exists """ + Id.Replace("""", """""") + """"
            cmd1.ExecuteNonQuery()
          End Using

          Me.VerifyTableExists(db)


          Using cmd As IDbCommand = CreateInsertCommand(db)
            Dim index As Integer = 0
            Using sr As StreamReader = New StreamReader(directoryName + fileNameOnly, System.Text.Encoding.Default, True)
              Dim line As String = sr.ReadLine

              ' Skip the header line if needed.
              Dim skipHeader As Boolean = index = 0 And TreatFirstRowAsColumnHeaders
              Do While Not line Is Nothing
                If cancellationToken.IsCancellationRequested Then
                  ' Returning here skips Commit, so the drop and the inserts made so far are not
                  ' committed.
                  Return
                End If
                ' Rows are split with the separator in effect at the end of the first pass.
                ' Separator lines in this pass are only skipped, not applied.
                Dim isControlLine As Boolean = line.ToLower.StartsWith("set separator ") Or line.ToLower.StartsWith("'set separator ")
                If skipHeader And Not isControlLine Then
                  skipHeader = False
                ElseIf Not isControlLine And Not String.IsNullOrEmpty(line.Trim) And Not line.StartsWith("'") Then


                  Dim columns As String() = SplitLine(line, currentSeparator).ToArray()

                  ' Parameters are filled by position and fields are trimmed. A missing or blank
                  ' field becomes Nothing, and fields beyond the parameter count are ignored.
                  For paramIndex As Integer = 0 To cmd.Parameters.Count - 1 Step 1
                    Dim param As IDbDataParameter = DirectCast(DirectCast(cmd.Parameters, IList).Item(paramIndex), IDbDataParameter)
                    If columns.Count > paramIndex AndAlso columns(paramIndex).Trim.Length > 0 Then
                      param.Value = columns(paramIndex).Trim
                    Else
                      param.Value = Nothing
                    End If
                  Next
                  cmd.ExecuteNonQuery()

                End If
                line = sr.ReadLine
              Loop
              index += 1
            End Using
          End Using
          transaction.Commit()
        End Using

        db.Close()

      End Using

    End If
  End Sub

#End Region 'Overrides

#Region "Overrides"

  Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
    Get
      Return DragDropBehavior.CanBeCopied
    End Get
  End Property

#End Region 'Overrides
End Class
End Namespace
