Imports System.IO
Imports System.Xml.Linq
Imports SolbeLia.Library.Diagnostics
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Builds one TextFile source for each .txt file found in DirectoryName and fills a DataSet table
''' from each source. Sources already listed in DataTableSources are kept and not created a second
''' time.
''' </summary>
Public Class FileSystemDataSource : Inherits DataSource

	Public Sub New()

	End Sub

	Public Property DirectoryName As String

	Public Overrides Function FillDataset(fillData As Boolean) As Boolean
		' Enter trace and log data
		StructuredTraceSource.Instance.Enter()
		StructuredTraceSource.Instance.TraceInformation("Filling DataSet")

		' Start working
		Try
			' Check directory name
			If _directoryName Is Nothing Or Not Directory.Exists(_directoryName) Then
				Throw New DirectoryNotFoundException(String.Format("Directory not found: {0}", _directoryName))
			End If

			' Check for existing DataSet
			If Me.DataSet Is Nothing Then
				Throw New InvalidOperationException("DataSet==NULL")
			End If

			' Get file names from directory
			Dim filenames As New List(Of String)(Directory.GetFiles(_directoryName, "*.txt"))
			filenames.AddRange(Directory.GetFiles(_directoryName, "*.xml"))

			' Cull the file names, removing the ones that are already in the DataFiles collection
			For Each fx In Me.DataTableSources
				Dim df As DataFile = TryCast(fx, DataFile)
				If Not String.IsNullOrEmpty(df.FileName) Then
					Dim filename As String = Path.GetFileName(df.FileName)
					Dim folder As String = Path.GetDirectoryName(df.FileName)
					' A source FileName with no folder part is resolved against DirectoryName.
					If String.IsNullOrEmpty(folder) Then folder = _directoryName
					' The separator is needed so the result matches what Directory.GetFiles
					' returns. For example, "C:\data" + "parts.txt" must give "C:\data\parts.txt",
					' not "C:\dataparts.txt".
					If Not folder.EndsWith(Path.DirectorySeparatorChar) Then folder &= Path.DirectorySeparatorChar
					Dim ff As String = String.Concat(folder, filename)
					' List.Contains is an exact, case-sensitive string match, so an existing
					' source is culled only when its path is spelled the same way.
					If filenames.Contains(ff) Then filenames.Remove(ff)
				End If
			Next

			' Create file sources
			For Each ff In filenames
				Dim df As DataFile
				Select Case Path.GetExtension(ff).ToUpper()
					Case ".TXT"
						df = New TextFile()
					Case Else
						df = Nothing
				End Select

				If df IsNot Nothing Then
					' Only the bare file name is stored. It is resolved against DirectoryName when
					' the sources are culled again.
					df.FileName = Path.GetFileName(ff)
					df.Name = Path.GetFileNameWithoutExtension(ff)
					df.Description = df.Name
					Me.DataTableSources.Add(df)
				End If
			Next

			' Match DataTables for each DataFile
			For Each dx In Me.DataTableSources
				Dim df As DataFile = TryCast(dx, DataFile)
				Dim tables As IEnumerable(Of DataTable)
				' With no TableRef the table is matched by file name without extension. Otherwise
				' it is matched by table Id.
				If String.IsNullOrEmpty(df.TableRef) Then
					' Find DataTable by name
					tables = From dt As DataTable In Me.DataSet.Tables Where dt.TableName = Path.GetFileNameWithoutExtension(df.FileName)
				Else
					' Find DataTable by Id
					tables = From dt As DataTable In Me.DataSet.Tables Where dt.Id = df.TableRef
				End If

				' Get the first matching DataTable
				Dim table As DataTable
				If tables.Count > 0 Then
					table = tables.First()
				Else
					' With no match a new table is added. It is named after the file and gets an
					' Id only when TableRef is set.
					table = New DataTable()
					If Not String.IsNullOrEmpty(df.TableRef) Then
						table.Id = df.TableRef
					End If
					table.TableName = Path.GetFileNameWithoutExtension(df.FileName)
					Me.DataSet.Tables.Add(table)
				End If

				' Fill the table
				df.FillTable(table, fillData)
			Next
		Catch ex As Exception
			' Trace error data and throw exception
			StructuredTraceSource.Instance.TraceData(TraceEventType.[Error], 0, String.Format("Error: {0}", ex.Message))
			StructuredTraceSource.Instance.Leave()
			Throw
		End Try

		' Success - trace data
		StructuredTraceSource.Instance.TraceInformation("DataSet filled successfully")
		StructuredTraceSource.Instance.Leave()

		' Returns True whenever it ends normally. Failures reach the caller only as rethrown
		' exceptions.
		Return True
	End Function

	''' <summary>
	''' Fills the table from the first source whose TableRef equals the table's Id. Failing that, it
	''' uses the source whose file is "&lt;TableName&gt;.txt".
	''' </summary>
	Protected Overrides Function FillTable(table As DataTable, fillData As Boolean) As Boolean
		' Enter trace and log data
		StructuredTraceSource.Instance.Enter()
		StructuredTraceSource.Instance.TraceInformation("Filling DataTable")

		Dim success As Boolean = False

		' Start working
		Try
			' Check for existing DataTable
			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			End If

			' Locate DataTableSource by for association to DataTable
			Dim df = From tsx As DataTableSource In Me.DataTableSources Where tsx.TableRef IsNot Nothing AndAlso tsx.TableRef.Equals(table.Id) Select tsx
			If df.Count > 0 Then
				success = df.First().FillTable(table, fillData)
			Else
				' Locate File for getting data
				For Each dsx In Me.DataTableSources
					' Get the table file name
					Dim filename As String = String.Concat(table.TableName, ".txt")
					Dim fi As New FileInfo(DirectCast(dsx, DataFile).FileName)
					' Only the file-name part is compared, ignoring case. For example, table
					' "Parts" matches "sub\PARTS.TXT".
					If StringComparer.InvariantCultureIgnoreCase.Equals(fi.Name, filename) Then
						success = dsx.FillTable(table, fillData)
						Exit For
					End If
				Next
			End If
		Catch ex As Exception
			' Trace error data and throw exception
			StructuredTraceSource.Instance.TraceData(TraceEventType.[Error], 0, String.Format("Error: {0}", ex.Message))
			StructuredTraceSource.Instance.Leave()
			Throw
		End Try

		' Success - trace data
		StructuredTraceSource.Instance.TraceInformation("DataTable filled successfully")
		StructuredTraceSource.Instance.Leave()

		Return success
	End Function

	''' <summary>
	''' Gets the Xml Element for this data source.
	''' </summary>
	''' <returns>XElement for this data source.</returns>
	Public Overrides Function ToXml() As XElement
		' DataSet must be set, since its Id is written as DataSetRef.
		Dim dataSourceElement = <data:FileSystemDataSource Id=<%= Me.Id %> Name=<%= Me.Name %> Description=<%= Me.Description %> DataSetRef=<%= Me.DataSet.Id %> SourceDirectoryName=<%= Me.DirectoryName %>/>

		' Write out the data source
		For Each df In Me.DataTableSources
			dataSourceElement.Add(DirectCast(df, DataFile).ToXml())
		Next

		Return dataSourceElement
	End Function

End Class
