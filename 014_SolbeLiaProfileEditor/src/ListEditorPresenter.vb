' Edits a list section as a database table. ReadTable fills a new DataSet through the section's
' connection, select command and adapter, and exposes its first table and view for binding. Row
' edits and deletions count as user changes through the table's row event handlers. Committing
' writes the synchronization flags, pushes the table back through UpdateTable and marks the
' profile dirty. Reverting rebuilds the synchronization presenters and rereads the table, and both
' database paths detach the row handlers while the adapter works.
Imports SolbeLia.ObveVik
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Data
Imports SolbeLia.Library

Public MustInherit Class ListEditorPresenter(Of T As ListSection)
  Inherits GenericEditorPresenter(Of ProfileSectionPresenter(Of T))

  Friend Sub New(ByVal section As ProfileSectionPresenter(Of T),
                 ByVal editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    AttachThrottledEvents()

    ' The enclosing lists section is found once here, and the lambdas look the help topics up each
    ' time the commands need them.
    Dim listsSection As ListsSection = section.Section.FindParent(Of ListsSection)
    _showTestStatusHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() listsSection.GetHelpTopic("TestStatus"))
    _showPreviewHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() listsSection.GetHelpTopic("Preview"))
  End Sub

  Private _showTestStatusHelpCommand As ShowHelpTopicCommand
  Public ReadOnly Property ShowTestStatusHelpCommand As ShowHelpTopicCommand
    Get
      Return _showTestStatusHelpCommand
    End Get
  End Property
  Private _showPreviewHelpCommand As ShowHelpTopicCommand
  Public ReadOnly Property ShowPreviewHelpCommand As ShowHelpTopicCommand
    Get
      Return _showPreviewHelpCommand
    End Get
  End Property

  Private _isReadingTable As Boolean
  Public Property IsReadingTable As Boolean
    Get
      Return _isReadingTable
    End Get
    Protected Set(ByVal value As Boolean)
      If _isReadingTable <> value Then
        _isReadingTable = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsReadingTable)))
      End If
    End Set
  End Property

  Private _isValid As Boolean
  Public Property IsValid As Boolean
    Get
      Return _isValid
    End Get
    Protected Set(ByVal value As Boolean)
      If _isValid <> value Then
        _isValid = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsValid)))
      End If
    End Set
  End Property

  Private _errorMessage As String
  Public Property ErrorMessage As String
    Get
      Return _errorMessage
    End Get
    Protected Set(ByVal value As String)
      If _errorMessage <> value Then
        _errorMessage = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ErrorMessage)))
      End If
    End Set
  End Property

  Private WithEvents _dataTable As DataTable
  Public ReadOnly Property DataTable As DataTable
    Get
      Return _dataTable
    End Get
  End Property

  Private _dataView As DataView
  Public Property DataView As DataView
    Get
      Return _dataView
    End Get
    Protected Set(ByVal value As DataView)
      If _dataView IsNot value Then
        _dataView = value
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(DataView)))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Order: the base class commits first, then the synchronizations, then the table. A table
  ''' update failure is traced and rethrown. In that case MarkAsDirty is skipped because
  ''' it comes after UpdateTable in the same Try.
  ''' </summary>
  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    ' Each synchronization presenter copies its enabled flag back to its section;
    ' SynchronizationPresenters stays Nothing until UpdateSynchronizations runs, which in this
    ' class happens only through RevertChanges.
    For Each synchronizationPresenter In SynchronizationPresenters
      synchronizationPresenter.CommitChanges()
    Next
    Try
      UpdateTable()
      SectionPresenter.Section.RootSection.Profile.MarkAsDirty()
    Catch ex As Exception
      Trace.TraceError(ex.ToString(), GetType(Application).Name)
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Rebuilds the synchronization presenters from the section and refills the table from the
  ''' database, discarding unsaved row edits.
  ''' </summary>
  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges
    UpdateSynchronizations
    ReadTable
  End Sub

  Private _synchronizationPresenters As ObservableCollection(Of ListSynchronizationEditorPresenter(Of T))
  Private Sub UpdateSynchronizations()
    ' The collection is created once and afterwards cleared and refilled, so bindings holding
    ' SynchronizationPresenters see the change through its collection events without a new
    ' property notification.
    If _synchronizationPresenters Is Nothing Then _synchronizationPresenters = New ObservableCollection(Of ListSynchronizationEditorPresenter(Of T))
    _synchronizationPresenters.Clear
    For Each synchro In SectionPresenter.Section.Synchronizations
      _synchronizationPresenters.Add(New ListSynchronizationEditorPresenter(Of T)(Me, synchro))
    Next
  End Sub

  Public ReadOnly Property SynchronizationPresenters As ObservableCollection(Of ListSynchronizationEditorPresenter(Of T))
    Get
      Return _synchronizationPresenters
    End Get
  End Property

  Private _dataSet As DataSet
  Protected Sub UpdateTable()
    If _dataTable IsNot Nothing Then
      Try
        ' Detaching first keeps the row events raised while the adapter writes and accepts rows
        ' from being reported as user edits; the Finally reattaches them even when Update throws.
        RemoveHandler _dataTable.RowChanged, AddressOf _dataTable_RowChanged
        RemoveHandler _dataTable.RowDeleted, AddressOf _dataTable_RowChanged
        Using connection As IDbConnection = SectionPresenter.Section.RootSection.Lists.OpenConnection
          Using selectCommand As IDbCommand = SectionPresenter.Section.CreateSelectCommand(connection)
            Dim adapter As IDbDataAdapter = SectionPresenter.Section.CreateTableAdapter(selectCommand)
            Using commandBuilder = SectionPresenter.Section.CreateCommandBuilder(adapter)
              ' Update runs inside the builder's Using block, so the builder stays alive for the
              ' whole write on a connection opened from the root lists section.
              adapter.Update(_dataSet)
            End Using
          End Using
          connection.Close
        End Using
      Finally
        AddHandler _dataTable.RowChanged, AddressOf _dataTable_RowChanged
        AddHandler _dataTable.RowDeleted, AddressOf _dataTable_RowChanged
      End Try
    End If
  End Sub

  Protected Overridable Sub ReadTable()
    Try
      ' The first read has no old table to unhook; later reads detach it before a fresh DataSet
      ' replaces it.
      If _dataSet IsNot Nothing Then
        RemoveHandler _dataTable.RowChanged, AddressOf _dataTable_RowChanged
        RemoveHandler _dataTable.RowDeleted, AddressOf _dataTable_RowChanged
      End If
      _dataSet = New DataSet()
      Using connection As IDbConnection = SectionPresenter.Section.RootSection.Lists.OpenConnection
        SectionPresenter.Section.VerifyTableExists(connection)
        Using selectCommand As IDbCommand = SectionPresenter.Section.CreateSelectCommand(connection)
          Dim adapter As IDbDataAdapter = SectionPresenter.Section.CreateTableAdapter(selectCommand)
          Using commandBuilder = SectionPresenter.Section.CreateCommandBuilder(adapter)
            adapter.Fill(_dataSet)
          End Using
        End Using
        connection.Close
      End Using
      ' The adapter fills the first table of the new DataSet; if none was produced, Tables(0)
      ' throws and the catch leaves DataTable and DataView at their earlier values.
      _dataTable = _dataSet.Tables(0)
      AddHandler _dataTable.RowChanged, AddressOf _dataTable_RowChanged
      AddHandler _dataTable.RowDeleted, AddressOf _dataTable_RowChanged
      _dataView = _dataTable.AsDataView
    Catch ex As Exception
      ' Read failures are traced under this type's name and swallowed, and DataView is still
      ' announced, so RevertChanges never sees the exception; the field above is set directly, so
      ' this is the only DataView notification.
      Trace.TraceError(ex.ToString, Me.GetType.Name)
    End Try
    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(DataView)))
  End Sub

  ''' <summary>
  ''' Serves both RowChanged and RowDeleted, so adding, editing or deleting a row all mark the
  ''' editor as changed.
  ''' </summary>
  Private Sub _dataTable_RowChanged(sender As Object, e As DataRowChangeEventArgs)
    UserMadeChanges()
  End Sub


End Class
