' Edits a profile's material-list section by discovering material database sources from the
' registry, listing the files of the selected source, and turning each file into a row presenter
' that carries the custom property names found in it. Reading RegistryDatabases for the first time
' fills the source list and selects its first entry, and selecting a source refreshes
' CurrentPaths. UpdateDatabases rebuilds the rows from scratch for the selected source. Each row
' change, reorder or deletion calls UserMadeChanges so the base list editor can commit or revert.
' ReadTable synchronizes the section off the UI thread before the base class reads it.
Imports SolbeLia.ObveVik
Imports System.IO
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.ComponentModel
Imports System.Threading
Imports System.Collections.ObjectModel

Public Class MaterialListEditorPresenter
    Inherits ListEditorPresenter(Of MaterialListSection)
    ''' <summary>
    ''' Both help commands resolve their topic lazily through the section, so the topic is looked up
    ''' when the command runs rather than at construction.
    ''' </summary>
    Private _helpCommand As ShowHelpTopicCommand
    Private _databasesHelpCommand As ShowHelpTopicCommand
    Friend Sub New(section As MaterialListSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
        _helpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("Settings"))
        _databasesHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("Databases"))
    End Sub
    Public ReadOnly Property HelpCommand As ShowHelpTopicCommand
        Get
            Return _helpCommand
        End Get
    End Property
    Public ReadOnly Property DatabasesHelpCommand As ShowHelpTopicCommand
        Get
            Return _databasesHelpCommand
        End Get
    End Property
    Private _isRegistryOk As Boolean
    Public Property IsRegistryOk As Boolean
        Get
            Return _isRegistryOk
        End Get
        Set(value As Boolean)
            If _isRegistryOk <> value Then
                _isRegistryOk = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsRegistryOk)))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Compared by reference in the setter, so assigning an equal but distinct source object still
    ''' counts as a change.
    ''' </summary>
    Private _selectedDatabaseKey As SolidWorksMaterialDatabaseSource
    Public Property SelectedDatabaseKey As SolidWorksMaterialDatabaseSource
        Get
            Return _selectedDatabaseKey
        End Get
        Set(value As SolidWorksMaterialDatabaseSource)
            If _selectedDatabaseKey IsNot value Then
                _selectedDatabaseKey = value
                ' Paths are refreshed before the notifications are raised, so listeners reacting
                ' to the new key already see the matching file list.
                UpdatePaths()
                OnPropertyChanged("CurrentKeyPath")
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedDatabaseKey)))
            End If
        End Set
    End Property
    Private _registryKeys As ObservableCollection(Of SolidWorksMaterialDatabaseSource)
    ''' <summary>
    ''' Runs once, from the first read of RegistryDatabases; if the registry read throws, the keys
    ''' added before the failure stay and IsRegistryOk becomes False. Selecting the first key, or
    ''' Nothing when none were found, also refreshes CurrentPaths through the setter.
    ''' </summary>
    Private Sub UpdateRegistryKeys()
        Try
            For Each key As SolidWorksMaterialDatabaseSource In SolidWorksRegistryHelper.GetMaterialDatabases(Nothing)
                _registryKeys.Add(key)
            Next
            IsRegistryOk = True
        Catch ex As Exception
            IsRegistryOk = False
        End Try
        SelectedDatabaseKey = _registryKeys.FirstOrDefault()
    End Sub
    Private _currentPaths As New ObservableCollection(Of String)
    Public ReadOnly Property RegistryDatabases As ObservableCollection(Of SolidWorksMaterialDatabaseSource)
        Get
            ' Lazy creation means the registry is only queried when a view first binds to this
            ' list.
            If _registryKeys Is Nothing Then
                _registryKeys = New ObservableCollection(Of SolidWorksMaterialDatabaseSource)
                UpdateRegistryKeys()
            End If
            Return _registryKeys
        End Get
    End Property
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()
    End Sub
    Private Sub UpdatePaths()
        ' Clearing first means a failure while listing files leaves only the paths added before
        ' the exception, which is written to the trace instead of propagating.
        _currentPaths.Clear()
        If SelectedDatabaseKey IsNot Nothing Then
            Try
                Dim paths = SelectedDatabaseKey.GetMaterialDatabaseFiles.Select(Function(fi) fi.FullName)
                For Each path In paths
                    _currentPaths.Add(path)
                Next

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End If
    End Sub
    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        ' A new collection instance replaces the old one, so the Databases notification is
        ' required for bound views to pick up the emptied list.
        _databases = New ObservableCollection(Of SolidWorksMaterialDatabasePresenter)
        UpdatePaths()
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Databases)))
    End Sub
    Public Sub MoveUp(db As SolidWorksMaterialDatabasePresenter)
        Dim index = _databases.IndexOf(db)
        ' Moves the row one position toward the top, while MoveDown moves it one position toward
        ' the bottom; the row index comes from the collection itself.
        _databases.Move(index, index - 1)
        UserMadeChanges()
    End Sub
    Public Sub MoveDown(db As SolidWorksMaterialDatabasePresenter)
        Dim index = _databases.IndexOf(db)
        _databases.Move(index, index + 1)
        UserMadeChanges()
    End Sub
    Public Sub DeleteDatabases()
        _databases.Clear()
        UserMadeChanges()
    End Sub
    Public ReadOnly Property CurrentPaths As ObservableCollection(Of String)
        Get
            Return _currentPaths
        End Get
    End Property
    Public Sub UpdateDatabases()
        ' Existing rows are always discarded first, so the result reflects only the currently
        ' selected source.
        DeleteDatabases()
        If SelectedDatabaseKey Is Nothing Then
            UpdatePaths()
            Return
        End If
        UpdatePaths()
        ' Starts as an empty array so that a failure to list the files results in no rows rather
        ' than an exception.
        Dim fiMat As FileInfo() = New FileInfo() {}
        Try
            fiMat = SelectedDatabaseKey.GetMaterialDatabaseFiles
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
        End Try
        Dim changed As Boolean = False
        For Each fi In fiMat
            Dim customPropertyList As New Dictionary(Of String, String)
            Dim db = New MaterialDataBase(fi.FullName)
            db.Read()
            For Each mat In db.AllMaterials
                For Each cp In mat.CustomProperties
                    ' Keys are upper-cased so names differing only in case merge; the first
                    ' spelling seen is kept, e.g. "Finish" then "FINISH" stores one entry with the
                    ' value "Finish".
                    If Not customPropertyList.ContainsKey(cp.Name.ToUpper()) Then
                        customPropertyList.Add(cp.Name.ToUpper(), cp.Name)
                    End If
                Next
            Next
            Dim mdbp = New SolidWorksMaterialDatabasePresenter(Me)
            mdbp.Name = fi.Name
            mdbp.DisplayName = Path.GetFileNameWithoutExtension(fi.Name)
            mdbp.IsExpandedByDefault = False
            For Each key In customPropertyList.Keys
                Dim propertyName = customPropertyList(key)
                mdbp.CustomPropertyNames.Add(propertyName)
            Next
            ' Contains uses the row's overridden Equals, so two files whose names differ only in
            ' case produce a single row.
            If Not _databases.Contains(mdbp) Then
                changed = True
                _databases.Add(mdbp)
            End If
        Next
        If changed Then
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Databases)))
        End If
        ' Called even when no row was added, because clearing the list already changed the
        ' editor's state.
        UserMadeChanges()
    End Sub
    Public Sub DataEdited()
        UserMadeChanges()
    End Sub
    Private _databases As ObservableCollection(Of SolidWorksMaterialDatabasePresenter)
    Public ReadOnly Property Databases As ObservableCollection(Of SolidWorksMaterialDatabasePresenter)
        Get
            Return _databases
        End Get
    End Property
    ''' <summary>
    ''' The section synchronization runs on a worker thread with a token that is never cancelled
    ''' here; the base read then runs after the await. IsValid becomes True only if both steps
    ''' succeed, otherwise the exception message is shown, and IsReadingTable is reset in every
    ''' case.
    ''' </summary>
    Protected Overrides Async Sub ReadTable()
        Try
            IsReadingTable = True
            ErrorMessage = String.Empty
            IsValid = False
            Using cts As New CancellationTokenSource
                Await System.Threading.Tasks.Task.Run(Sub() SectionPresenter.Section.SynchronizeTable(cts.Token, Nothing))
            End Using
            MyBase.ReadTable()
            IsValid = True
        Catch ex As Exception
            ErrorMessage = ex.Message
        Finally
            IsReadingTable = False
        End Try
    End Sub
End Class
