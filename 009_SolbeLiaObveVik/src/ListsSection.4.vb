' Holds the profile's lists configuration as an XML element and owns the SQLite database that
' caches the lists' data. CreateChildren builds five groups of list sections: regular, file,
' database, HTTP and material. AllLists flattens these groups into one list, and Synchronize walks
' them group by group. Every database step opens its own connection from ConnectionString, so the
' profile's database file name must be set before Synchronize, CreateSynchronizationTable or
' VerifyTablesExist runs. Synchronize checks the connection and creates the Synchronization table
' before it touches any list.
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.IO
Imports System.Text
Imports System.Threading
Imports SolbeLia.ObveVik.Interfaces.Profile.Lists
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Diagnostics
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	'''<summary>
	'''Lists section
	'''</summary>
	Partial Public Class ListsSection
		Inherits Global.SolbeLia.ObveVik.BuiltinProfileSection


		''' <summary>
		''' Adds an empty CachePath attribute when it is missing, because the CachePath accessors
		''' read and write that attribute with no null check.
		''' </summary>
		Friend Sub New(e As Global.System.Xml.Linq.XElement)
			MyBase.New(e)
			If (e.Attribute("CachePath") Is Nothing) Then
				e.Add(New Global.System.Xml.Linq.XAttribute("CachePath", ""))
			End If
		End Sub

		Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
			Get
				Return True
			End Get
		End Property


		Public Property CachePath() As Global.System.String
			Get
				Return Element.Attribute("CachePath").Value
			End Get
			Set
				Element.Attribute("CachePath").Value = value
			End Set
		End Property


		'''<summary>
		'''Regular lists section
		'''</summary>
		Public ReadOnly Property RegularLists() As RegularListsSection
			Get
				Return _regularLists
			End Get
		End Property
		
		'''<summary>
		'''Database lists section
		'''</summary>
		Public ReadOnly Property DatabaseLists() As DatabaseListsSection
			Get
				Return _databaseLists
			End Get
		End Property
		
		'''<summary>
		'''Binary lists section
		'''</summary>
		Public ReadOnly Property FileLists() As FileListsSection
			Get
				Return _fileLists
			End Get
		End Property
		
		'''<summary>
		'''Material lists section
		'''</summary>
		Public ReadOnly Property MaterialLists() As MaterialListsSection
			Get
				Return _materialLists
			End Get
		End Property
		
		'''<summary>
		'''Http lists section
		'''</summary>
		Public ReadOnly Property HttpLists() As HttpListsSection
			Get
				Return _httpLists
			End Get
		End Property
		
		Public Sub ClearBase64Data()
			' Empties the text of the Data child but keeps the element itself.
			Element.<cw:Data>.Value = String.Empty
		End Sub

		Public Sub CreateSynchronizationTable()
			Using connection = OpenConnection()
				Using command = connection.CreateCommand()
					' IF NOT EXISTS makes repeated calls harmless, and TableId as primary key
					' allows one row per table.
					command.CommandText = "CREATE TABLE IF NOT EXISTS Synchronization (TableId varchar PRIMARY KEY, TextData varchar, Comment varchar)"
					command.ExecuteNonQuery()
				End Using
			End Using
		End Sub

		Public Sub Synchronize(
			cancellationToken As CancellationToken,
			Optional startCallback As Action(Of ListSection) = Nothing,
			Optional endCallback As Action(Of ListSection) = Nothing,
			Optional syncModes As ListSynchronizationMode = ListSynchronizationMode.Automatic)
			' A list qualifies only when all of its own mode flags are inside syncModes. It must
			' also either need synchronization or have been requested with Manual set in
			' syncModes. For example, with syncModes Automatic, a list whose mode is Automatic is
			' synchronized only when NeedsSynchronization is True.
			Dim shouldSync As Func(Of ListSection, ListSynchronizationMode, Boolean) =
				Function(ls, mode) ((ls.SynchronizationMode And mode) = ls.SynchronizationMode) AndAlso
				If(((mode And ListSynchronizationMode.Manual) = ListSynchronizationMode.Manual) OrElse ls.NeedsSynchronization, True, False)
			Dim exceptions As New List(Of Exception)()
			Try
				' Opening and disposing a connection first means an unreachable database fails as
				' a DbException before any callback runs.
				Call OpenConnection().Dispose()
				Call CreateSynchronizationTable()
				For Each rls As RegularListSection In RegularLists.Children
					' Cancellation returns quietly, without throwing and without reporting
					' missing-file errors already collected.
					If (cancellationToken.IsCancellationRequested) Then Return
					If (shouldSync(rls, syncModes)) Then
						startCallback?.Invoke(rls)
						rls.SynchronizeTable(cancellationToken)
						endCallback?.Invoke(rls)
					End If
				Next
				' File lists sit two levels deep: folder sections, then file sections.
				For Each fileListSection As DataFolderSection In FileLists.Children
					If (cancellationToken.IsCancellationRequested) Then Return
					For Each ls As DataFileSection In fileListSection.Children
						If (cancellationToken.IsCancellationRequested) Then Return
						If (shouldSync(ls, syncModes)) Then
							' A missing file is recorded and the run moves on to the next list,
							' while any other exception still aborts the whole run.
							Try
								startCallback?.Invoke(ls)
								ls.SynchronizeTable(cancellationToken)
								endCallback?.Invoke(ls)
							Catch fileNotFound As FileNotFoundException
								exceptions.Add(fileNotFound)
								'do not throw here to avoid aborting the synchronization of all lists
							End Try
						End If
					Next
				Next
				For Each databaseConnectionSection As DatabaseConnectionSection In DatabaseLists.Children
					If (cancellationToken.IsCancellationRequested) Then Return
					For Each ls As QueryListSection In databaseConnectionSection.Children
						If (cancellationToken.IsCancellationRequested) Then Return
						If (shouldSync(ls, syncModes)) Then
							startCallback?.Invoke(ls)
							ls.SynchronizeTable(cancellationToken)
							endCallback?.Invoke(ls)
						End If
					Next
				Next
				For Each httpListConectionSection As HttpConnectionSection In HttpLists.Children
					If (cancellationToken.IsCancellationRequested) Then Return
					For Each httpList As JsonHttpListSection In httpListConectionSection.Children
						If (cancellationToken.IsCancellationRequested) Then Return
						If (shouldSync(httpList, syncModes)) Then
							startCallback?.Invoke(httpList)
							httpList.SynchronizeTable(cancellationToken)
							endCallback?.Invoke(httpList)
						End If
					Next
				Next
				' Material lists are reached through AllLists rather than Children.
				For Each mls In MaterialLists.AllLists
					If (cancellationToken.IsCancellationRequested) Then Return
					If (shouldSync(mls, syncModes)) Then
						startCallback?.Invoke(mls)
						mls.SynchronizeTable(cancellationToken)
						endCallback?.Invoke(mls)
					End If
				Next
				' Collected missing-file errors surface only after every group has run, one
				' message line per error.
				If exceptions.Count > 0 Then
					Dim sb As New System.Text.StringBuilder()
					sb.AppendLine("Failed to synchronize lists:")
					For Each ex In exceptions
						sb.AppendLine(ex.Message)
					Next
					Throw New UserFriendlyException(sb.ToString())
				End If
			Catch ex As DbException
				' A database or I/O failure is swallowed once cancellation is requested; otherwise
				' it is rewrapped with the original kept as the inner exception.
				If cancellationToken.IsCancellationRequested Then Return
				Throw New UserFriendlyException("Failed to synchronize lists: " & ex.Message, ex)
			Catch ex As IOException
				If cancellationToken.IsCancellationRequested Then Return
				Throw New UserFriendlyException("Failed to synchronize lists: " & ex.Message, ex)
			End Try
		End Sub
		
		'''<summary>
		'''Create child sections
		'''</summary>
		Public Overrides Sub CreateChildren()
			'RegularLists
			_regularLists = AddChild(Of RegularListsSection)(Element.<cw:ProfileDataSource>)
			
			'BinaryLists
			_fileLists = New FileListsSection(Element)
			' File, database and HTTP groups are built on this section's own element, unlike the
			' regular and material groups, which bind to their own child elements.
			AddChild(_fileLists, Nothing)
			
			'DatabaseLists
			_databaseLists = New DatabaseListsSection(Element)
			AddChild(_databaseLists, Nothing)
			
			'MaterialLists
			_materialLists = AddChild(Of MaterialListsSection)(Element.<cw:MaterialDataSource>)

			'HttpLists
			_httpLists = New HttpListsSection(Element)
			AddChild(_httpLists, Nothing)
			
			' The base class runs last, after all five group fields are set.
			MyBase.CreateChildren()
		End Sub
		
		Public ReadOnly Property AllLists As System.Collections.Generic.IEnumerable(Of ListSection)
			Get
				' Builds a new list on each call, ordered regular, database, file, material, HTTP.
				' This order differs from the order Synchronize uses.
				Dim lists As New List(Of ListSection)

				For Each li In _regularLists.Children
					lists.Add(CType(li, ListSection))
				Next

				For Each databaseConnection In _databaseLists.Children
					For Each li In databaseConnection.Children
						lists.Add(CType(li, ListSection))
					Next
				Next

				For Each fli In _fileLists.Children
					For Each li In fli.Children
						lists.Add(CType(li, ListSection))
					Next
				Next

				For Each li In _materialLists.AllLists
					lists.Add(li)
				Next

				For Each httpConnection In _httpLists.Children
					For Each li In httpConnection.Children
						lists.Add(CType(li, HttpListSection))
					Next
				Next

				Return lists
			End Get
		End Property

		'''<summary>
		'''Create element
		'''</summary>
		Protected Overrides Function CreateElement() As Global.System.Xml.Linq.XElement
			' A new section starts with an empty CachePath and an empty Data child.
			Dim element = <cw:Lists CachePath=""><cw:Data/></cw:Lists>
			Return element
		End Function

		Public ReadOnly Property ConnectionString As String
			Get
				' Points SQLite at the profile's database file.
				Return $"Data Source={RootSection.Profile.DatabaseFileName}"
			End Get
		End Property

		''' <summary>
		''' The caller receives an already open connection and must dispose it.
		''' </summary>
		Public Function OpenConnection() As IDbConnection
			Dim connection As New SQLiteConnection(ConnectionString)
			connection.Open()
			Return connection
		End Function

		Public Sub VerifyTablesExist()
			' There is nothing to verify when the profile has no data cache source.
			If RootSection.Profile.DataCacheSource Is Nothing Then Return
			Using cn = RootSection.Lists.OpenConnection()
				Using transactionTimeMeasure = New TimeMeasure("Opening transaction")
					' A single transaction covers every list. If any VerifyTableExists call
					' throws, Commit is skipped and disposing the uncommitted transaction rolls it
					' back.
					Using tr = cn.BeginTransaction()
						Using lsToVerifyTimeMeasure = New TimeMeasure("Verifying lists")
							For Each l In AllLists
								l.VerifyTableExists(cn)
							Next
						End Using
						tr.Commit()
					End Using
				End Using
				cn.Close()
			End Using
		End Sub
	End Class
End Namespace
