' Holds the section types for user-defined data columns and file-backed lists.
' DataColumnSectionBase gives a column a name, a query parameter name taken from its Id, and group
' keys from a GroupKeys child section. DataFileSection ties a list to a file. WriteTable matches
' the list's column sections to a DataTable and then rewrites the list's database table in one
' transaction. LaunchEditor opens the file in an external editor and returns a listener that is
' disposed when the editor exits.
Imports SolbeLia.ObveVik.Evaluate
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

	Public MustInherit Class DataColumnSectionBase

		Inherits UserDefinedProfileSection

		Protected Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)

			MyBase.New(parent, serializedSection)

		End Sub

		'''<summary>
		'''Initializes a new empty instance of the <see cref="SolbeLia.ObveVik.DataColumnSectionBase"/> class.
		'''</summary>

		Protected Sub New()

		End Sub

		Protected Sub New(ByVal e As XElement)

			MyBase.New(e)

		End Sub

		Public Overrides ReadOnly Property IsBuiltinSection As Boolean
			Get
				Return False
			End Get
		End Property

		Private _queryParameterName As String

		Public ReadOnly Property QueryParameterName As String
			Get
				' The name is cached on first read: Id "My Col" gives "@MyCol". A later change of
				' Id does not change it.
				If _queryParameterName Is Nothing Then
					_queryParameterName = "@" & Id.Replace(" ", "")
				End If
				Return _queryParameterName
			End Get
		End Property

		Protected Overrides Function CreateElement() As XElement
			' Each new column element gets a fresh GUID as its Id.
			Return <cw:Column Id=<%= Guid.NewGuid.ToString() %>/>
		End Function

		Protected Overrides Sub ParseLegacyData()
			' Legacy GroupKey elements become group key sections before the base class parses its
			' own legacy data.
			ParseLegacyData(Of GroupKeySection)(Element.<cw:GroupKey>, "Group keys", Nothing)
			MyBase.ParseLegacyData()
		End Sub

		Public ReadOnly Property GroupKeys As IEnumerable(Of GroupKeySection)
			Get
				Dim result As New List(Of GroupKeySection)
				' Only the first GroupKeys child is read. Without one the result is an empty list.
				Dim gkeys = (From c In Me.Children Where TypeOf c Is GroupKeysSection Select DirectCast(c, GroupKeysSection)).FirstOrDefault
				If gkeys IsNot Nothing Then
					Dim gkeysC = From c In gkeys.Children Where TypeOf c Is GroupKeySection Select DirectCast(c, GroupKeySection)
					result.AddRange(gkeysC)
				End If
				Return result
			End Get
		End Property
		<IsEditableProperty>
		<PropertyCategory("GeneralProperties")>
		Public Property Name() As String
			Get
				Return [Property]("Name").Value
			End Get
			Set(ByVal Value As String)
				' The rename only runs when the name changes, and it runs before the assignment so
				' RenameColumn still gets the old name.
				If [Property]("Name").Value <> Value Then
					RenameColumn([Property]("Name").Value, Value)
					[Property]("Name").Value = Value
				End If
			End Set
		End Property

		Public Overrides ReadOnly Property DisplayName As String
			Get
				Return Name
			End Get
		End Property

		Private Sub RenameColumn(ByVal oldName As String, ByVal newName As String)
		End Sub

		Public Overloads Function ReplaceWith(Of t As DataColumnSectionBase)(ByVal newId As String) As t
			' The base replace gets no id, and the new section's id is set straight after.
			Dim r = MyBase.ReplaceWith(Of t)(Nothing)
			r.SetId(newId)
			Return r
		End Function

	End Class

	Public MustInherit Class DataFileSection
		Inherits ListSection

		Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Friend Sub New()
			MyBase.New()
		End Sub

		Friend Sub New(e As XElement)
			MyBase.New(e)
		End Sub

		<IsFileInfoProperty("Text files (*.txt)|*.txt|Csv files (*.csv)|*.csv|All files (*.*)|*.*")>
		<PropertyCategory("GeneralProperties")>
		Public Property FileName As IO.FileInfo
			Get
				Return TypedProperty(Of IO.FileInfo)("FileName").TypedValue
			End Get
			Set(value As IO.FileInfo)
				TypedProperty(Of IO.FileInfo)("FileName").TypedValue = value
			End Set
		End Property

		Public Overrides ReadOnly Property IsEditable As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Writes the table's rows into the list's cached table; the list's columns take the table's column names.
		''' False when cancelled before all rows were written.
		''' </summary>
		Protected Function WriteTable(table As System.Data.DataTable, cancellationToken As Threading.CancellationToken) As Boolean
			Dim columnSections = Columns.ToList()
			' Surplus sections are removed from the end. With 5 sections and 3 table columns,
			' indices 4 then 3 go. With fewer sections than columns, this loop does nothing.
			For i = columnSections.Count - 1 To table.Columns.Count Step -1
				columnSections(i).Remove()
			Next
			' Column i is renamed to match table column i, and a new DataColumnSection is added
			' for each column past the existing ones.
			For i = 0 To table.Columns.Count - 1
				If i < columnSections.Count Then
					columnSections(i).Name = table.Columns(i).ColumnName
				Else
					AddChild(Of DataColumnSection)(AddressOf GetTargetFeatureForNewSection).Name = table.Columns(i).ColumnName
				End If
			Next

			Using connection = RootSection.Lists.OpenConnection()
				Using transaction = connection.BeginTransaction()
					Using drop = connection.CreateCommand()
						' The table named by Id is dropped inside the transaction, with the name
						' double-quoted as an identifier, before VerifyTableExists runs.
						drop.CommandText = "drop table if exists """ & Id & """"
						drop.ExecuteNonQuery()
					End Using
					VerifyTableExists(connection)
					Using insert = CreateInsertCommand(connection)
						For Each row As System.Data.DataRow In table.Rows
							' On cancellation it returns False before Commit, so the drop and any
							' inserted rows are not committed.
							If cancellationToken.IsCancellationRequested Then Return False
							For i = 0 To table.Columns.Count - 1
								' Parameter i is bound to column i: null cells become Nothing and
								' all other cells become their text.
								CType(insert.Parameters(i), System.Data.IDbDataParameter).Value = If(row.IsNull(i), Nothing, row(i).ToString())
							Next
							insert.ExecuteNonQuery()
						Next
					End Using
					transaction.Commit()
				End Using
			End Using
			Return True
		End Function

		Public Overrides Function LaunchEditor(listEditorExecutable As String) As ListEditorListener
			MyBase.LaunchEditor(listEditorExecutable)
			' The editor starts only if the file exists, otherwise the result is Nothing. The path
			' is quoted so paths with spaces stay one argument.
			If FileName.Exists Then
				Dim result As TextFileEditorListener
				Dim pi As New ProcessStartInfo
				pi.Arguments = """" & FileName.FullName & """"
				pi.FileName = listEditorExecutable
				result = New TextFileEditorListener(FileName.FullName)
				Dim p As Process = Process.Start(pi)
				' When the editor exits, the handler disposes the listener and the process. Exited
				' is raised only after EnableRaisingEvents is set below.
				AddHandler p.Exited, Sub()
														  result.Dispose()
														  result = Nothing
														  p.Dispose()
													  End Sub
				p.EnableRaisingEvents = True
				Return result
			Else
				Return Nothing
			End If
		End Function


	End Class

End Namespace
