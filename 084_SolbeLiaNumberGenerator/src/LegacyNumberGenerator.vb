Imports System.IO
Imports System.Data.OleDb
Imports SolbeLia.NumberGenerator.Exceptions
Imports System.Linq

''' <summary>
''' A generator based on the "drawing numbers.xls" file.
''' </summary>
''' <remarks>
''' In the file there is a single sheet named "SWData". This sheet has
''' two columns named "Number" & "Used". When there isn't a value in the
''' Used column the number is considered free.
''' </remarks>
Public Class LegacyNumberGenerator
    Inherits NumberGeneratorBase


    ''' <summary>
    ''' Numbers taken by this instance. They are kept until Commit or Rollback decides what goes
    ''' back to the sheet.
    ''' </summary>
    Protected ReadOnly Property ReservedNumbers As New List(Of Object)

    Public Sub New(fileInfo As FileInfo)
        _fileInfo = fileInfo
    End Sub

    ''' <summary>
    ''' From a profile's LegacyNumberGenerator element, with the file name and folder the factory
    ''' resolved from it.
    ''' </summary>
    Public Sub New(source As XElement, fileName As String, directoryName As String)
        Me.New(New FileInfo(Path.Combine(If(directoryName, String.Empty), fileName)))
    End Sub

    Private _fileInfo As FileInfo

    Public ReadOnly Property FileInfo As FileInfo
        Get
            Return _fileInfo
        End Get
    End Property


    ''' <summary>
    ''' The name of the generator file (drawing numbers.xls by default)
    ''' </summary>
    Public ReadOnly Property FileName As String
        Get
            Return _fileInfo.Name
        End Get
    End Property

    Public ReadOnly Property DirectoryName As String
        Get
            Return _fileInfo.DirectoryName
        End Get
    End Property

    Private _reserver As String
    Public Property Reserver As String
        Get
            Return _reserver
        End Get
        Set(value As String)
            _reserver = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the full path of the generator file.
    ''' </summary>
    ''' <remarks>It is the concatenation of the <see cref="DirectoryName">DirectoryName</see> &amp; <see cref="FileName">FileName</see> property separated by a path separator.</remarks>
    Public ReadOnly Property FullPath As String
        Get
            Dim fullPathValue = String.Empty
            If Not String.IsNullOrEmpty(DirectoryName) Then
                fullPathValue = DirectoryName
                If Not fullPathValue.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                    fullPathValue &= System.IO.Path.DirectorySeparatorChar
                End If
            End If
            fullPathValue &= FileName
            Return fullPathValue
        End Get
    End Property


    Public Overrides Function GetNextNumber() As String

        ' Get a free number from the file.

        Dim NewSerialNumber As String = String.Empty
        Dim connection As OleDbConnection = Nothing
        Dim Committed = False

        Try
            Dim SelectCommandText As String
            ' Without a reserver, a free row has an empty Used cell. With a reserver, the rows
            ' whose Used cell holds that name are set aside for it.
            If String.IsNullOrEmpty(Reserver) Then
                SelectCommandText = "SELECT Number FROM [SWData$] WHERE Used IS NULL ORDER BY Number"
            Else
                SelectCommandText = "SELECT Number FROM [SWData$] WHERE Used = ? ORDER BY Number"
            End If
            connection = GetConnection()
            Dim DBCommand As OleDbCommand = New OleDbCommand(SelectCommandText, connection)
            With DBCommand
                ' Jet binds "?" parameters by position, so the name does not matter. This
                ' parameter is added even to the IS NULL query, and the update below reuses it
                ' for its WHERE value.
                Dim p As OleDbParameter = .Parameters.Add(Reserver, OleDbType.VarChar)
                p.Value = Reserver
            End With
            Dim DBAdapder As OleDbDataAdapter = New OleDbDataAdapter
            DBAdapder.SelectCommand = DBCommand
            Dim DBTable As New DataTable
            DBAdapder.Fill(DBTable)
            ' When nothing matched this throws DataTableFullException or
            ' NoFreeNumbersException, so the code below only runs with at least one row.
            ValidateTable(DBTable)  ' throws exception if table is empty of no numbers with specified reserver

            If DBTable.Rows.Count > 0 Then
                ' This number has not been used yet.
                NewSerialNumber = DBTable.Rows(0)("Number").ToString
                If Not String.IsNullOrEmpty(NewSerialNumber) Then
                    ' Update Excel spreadsheet to show it's been used.
                    SelectCommandText = "Update [SWData$] set Used = 'X' WHERE Number = ?"
                    DBCommand.CommandText = SelectCommandText
                    DBCommand.Parameters(0).Value = NewSerialNumber
                    Dim RowsUpdated As Integer = DBCommand.ExecuteNonQuery
                    ' The number is returned either way, but it is tracked for Commit or
                    ' Rollback only when the update changed a row.
                    If RowsUpdated > 0 Then
                        Trace.WriteLine("GetNextNumber: " & RowsUpdated.ToString & " row(s) updated")
                        Committed = True
                    End If
                End If
            End If
        Finally
            If connection IsNot Nothing Then
                ' The connection is disposed on every path, including when validation throws.
                connection.Dispose()
            End If
        End Try

        If Committed AndAlso Not String.IsNullOrEmpty(NewSerialNumber) Then
            ReservedNumbers.Add(NewSerialNumber)
        End If

        Return NewSerialNumber


    End Function

    ''' <summary>
    ''' Skips duplicates. GetNextNumber adds to the list without this check.
    ''' </summary>
    Friend Sub ReserveNumber(number As String)
        If Not ReservedNumbers.Contains(number) Then ReservedNumbers.Add(number)
    End Sub

    Public Sub ReleaseNumber(number As Object)
        Dim connection As OleDbConnection = Nothing
        ' Release writes Reserver back into Used, so a reserved number returns to its
        ' reserver's pool. With no reserver, the Used cell is set to NULL.
        If Reserver Is Nothing Then Reserver = String.Empty

        Try
        connection = GetConnection()
        Dim selectCmdTx0 = "select * from [SWData$] WHERE Number = ? ORDER BY Number"
        Dim DBCommand As OleDbCommand = New OleDbCommand(selectCmdTx0, connection)
        DBCommand.Parameters.Add(CType(number, String), OleDbType.VarChar).Value = number
        Dim DBAddapder As New OleDbDataAdapter
        DBAddapder.SelectCommand = DBCommand
        Dim DBTable As New DataTable
        DBAddapder.Fill(DBTable)
        ' Only rows marked "X" (in any case) are released. Free rows and rows still holding a
        ' reserver name are left as they are.
        If DBTable.Rows.Count > 0 AndAlso _
            DBTable.Rows(0).Item("Used").ToString.ToUpper.Equals("X") Then
            ' Update Excel spreadsheet to show it's no longer used
            selectCmdTx0 = "Update [SWData$] set Used = ? WHERE Number= ?"
            DBCommand.Parameters.Clear()
            DBCommand.Parameters.Add(Reserver, OleDbType.VarChar).Value = If(String.IsNullOrEmpty(Reserver), CObj(DBNull.Value), Reserver)
            DBCommand.Parameters.Add(CType(number, String), OleDbType.VarChar).Value = number
            DBCommand.CommandText = selectCmdTx0
            Dim RowsUpdated As Integer = DBCommand.ExecuteNonQuery
            If RowsUpdated > 0 Then
                Trace.WriteLine("ReleaseNumber: " & RowsUpdated.ToString & " row(s) updated. Released number: " & CType(number, String))
            Else
                Trace.WriteLine("Could not find number to release. Number: " & CType(number, String))
            End If
        End If
        Finally
            If connection IsNot Nothing Then connection.Dispose()
        End Try
    End Sub

    Private Function GetConnection() As OleDbConnection
        ValidateFileName()

        ' The Jet 4.0 provider with Excel 8.0 reads .xls workbooks. The path is quoted so it
        ' may contain spaces.
        Dim connection As New OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0; Data Source='" & FullPath & "'; Extended Properties=Excel 8.0;")
        connection.Open()
        Return connection
    End Function

    Private Sub ValidateFileName()
        If String.IsNullOrEmpty(FullPath) Then Throw New SolbeLia.NumberGenerator.Exceptions.NoFileNameException("FileName is null or empty.")
        If Not File.Exists(FullPath) Then Throw New FileNotFoundException("Number generator file not found.")
    End Sub

    Private Sub ValidateTable(ByVal Table As DataTable)
        ' With no reserver, an empty result means the whole sheet is used up. With a reserver,
        ' only that reserver's numbers are exhausted.
        If ((Reserver = "" Or Reserver = Nothing) And Table.Rows.Count < 1) Then Throw New DataTableFullException("Specified Excel file is full.")
        If (Table.Rows.Count < 1) Then Throw New NoFreeNumbersException("No free numbers with the specified reserver.")
    End Sub

    ''' <summary>
    ''' Keeps the last number taken and releases all earlier ones. For example, after taking
    ''' 101, 102 and 103, Commit releases 101 and 102 and keeps 103.
    ''' </summary>
    Public Sub Commit()
        For Each item As String In ReservedNumbers
            If item IsNot ReservedNumbers.Last Then
                'Just release the reservation
                ReleaseNumber(item)
            End If
        Next
        ReservedNumbers.Clear()
    End Sub

    Public Sub Rollback()
        ' Every number taken since the last Commit or Rollback goes back to the sheet,
        ' including the last one.
        For Each Number In ReservedNumbers.ToArray
            ReleaseNumber(Number)
        Next
        ReservedNumbers.Clear()
    End Sub

End Class
