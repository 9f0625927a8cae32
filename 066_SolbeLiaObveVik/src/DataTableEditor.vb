Imports SolbeLia.Data
Imports System.Windows.Threading
Imports System.Threading

''' <summary>
''' The <b>DataTableEditor</b> class provides the interface that must be implemented when creating an editor for a specific data file like text- or xml-files.
''' </summary>
Public Class DataTableEditor
  Implements IDisposable

  ''' <summary>
  ''' Stores a reference to the user interface thread.
  ''' </summary>
  ''' <remarks>This is used to avoid calls to BeginInvoke or Invoke if the call is being done already in the correct thread.</remarks>
  Private _dispatcher As Dispatcher

#Region " Constructor "

  ''' <summary>
  ''' The constructing thread's dispatcher becomes the one CheckAccess accepts and CommitChanges
  ''' marshals to.
  ''' </summary>
  Protected Sub New(ByVal editorService As DataTableEditorService, ByVal dataTable As DataTable)
    _editorService = editorService
    _dataTable = dataTable
    _dispatcher = Dispatcher.CurrentDispatcher
  End Sub

#End Region

#Region " Public Properties "

  Public ReadOnly Property Dispatcher() As Dispatcher
    Get
      Return _dispatcher
    End Get
  End Property

  Private _editorService As DataTableEditorService
  Friend ReadOnly Property EditorService() As DataTableEditorService
    Get
      Return _editorService
    End Get
  End Property

  Private _dataTable As DataTable

  Public ReadOnly Property DataTable() As DataTable
    Get
      Return _dataTable
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Returns True if the calling thread can access this instance of the data table editor.
  ''' </summary>
  ''' <remarks>This method simply wraps the <see cref="Dispatcher"/>.CheckAccess</remarks>
  Protected Function CheckAccess() As Boolean
    ' Same test as Dispatcher.CheckAccess, done by comparing thread objects.
    Return Thread.CurrentThread Is _dispatcher.Thread
  End Function

#Region " Public Methods "

  ''' <summary>
  ''' Returns False if the editor cannot be launched. Sub-classes can implement this to add to this logic (e.g. used together with security policies).
  ''' </summary>
  ''' <remarks>The <see cref="DataTableEditorService"/> calls this property before launching the editor.</remarks>
  Public Overridable ReadOnly Property CanBeLaunched As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Initializes this instance.
  ''' </summary>
  ''' <remarks>
  ''' By default no changes are pending in the Datatable wrapped by this instance.
  ''' </remarks>
  Protected Overridable Sub Initialize()
    ' Changes pending before launch become the baseline. After this they can no longer be
    ' rejected or counted as uncommitted.
    DataTable.AcceptChanges()
  End Sub

  ''' <summary>
  ''' Commits any pending change and applies them to the appropriate datasource.
  ''' </summary>
  Public Overridable Sub CommitChanges()
  End Sub

  Public Overridable Sub DiscardChanges()
    ' Returns rows to their state at the last AcceptChanges, which is the one made in Initialize
    ' unless something accepted changes later.
    DataTable.RejectChanges()
  End Sub

  ''' <summary>
  ''' A non-empty DefaultView.Sort always reports True, even with no row edits. Otherwise the
  ''' result is True only when GetChanges finds an added, modified or deleted row.
  ''' </summary>
  Public ReadOnly Property HasUncommittedChanges() As Boolean
    Get
      If String.IsNullOrEmpty(DataTable.DefaultView.Sort) Then
        Dim l_changes As System.Data.DataTable = DataTable.GetChanges()
        If l_changes Is Nothing OrElse l_changes.Rows.Count = 0 Then Return False
      End If
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Raising Finished lets the service stop tracking this editor. Changes are neither committed
  ''' nor discarded here.
  ''' </summary>
  Public Overridable Sub Finish()
    OnFinished(EventArgs.Empty)
  End Sub

#End Region

#Region " Events "

  Public Event Finished As EventHandler

  Protected Sub OnFinished(ByVal e As EventArgs)
    RaiseEvent Finished(Me, e)
  End Sub

#End Region

  ' To detect redundant calls
  Private disposedValue As Boolean = False

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
      End If
    End If
    ' Set even when disposing is False, so any later call does nothing.
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class

''' <summary>
''' Edits a table that has no data source. Committing writes the table's XML back into the profile
''' and saves the profile file.
''' </summary>
Public Class UnboundDataTableEditor
  Inherits DataTableEditor

  Friend Sub New(ByVal editorService As DataTableEditorService, ByVal dataTable As SolbeLia.Data.DataTable)
    MyBase.New(editorService, dataTable)
    ' Called by the concrete constructor once the base fields are set.
    Initialize()
  End Sub

  ''' <summary>
  ''' Launchable when the profile file exists and is not read-only, or when it does not exist yet
  ''' and its directory is not read-only.
  ''' </summary>
  Public Overrides ReadOnly Property CanBeLaunched() As Boolean
    Get
      Dim l_file As New IO.FileInfo(EditorService.Profile.FullPath)
      If l_file.Exists Then
        If (l_file.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then Return False Else Return True
      Else
        If (l_file.Directory.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then Return False Else Return True
      End If
    End Get
  End Property

  Public Overrides Sub CommitChanges()
    ' Only DataTable elements in this namespace are considered for replacement.
    Dim l_namespace As Xml.Linq.XNamespace = Xml.Linq.XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd")
    Dim l_name As Xml.Linq.XName = l_namespace.GetName("DataTable")
    ' Id is matched without a namespace, because unprefixed XML attributes have none.
    Dim l_id As Xml.Linq.XName = Xml.Linq.XNamespace.Get("").GetName("Id")

    MyBase.CommitChanges()

    ' Make sure the changes are written to the same sort order as in the default view.
    DataTable.ApplySortFromDefaultView()

    ' Find the item and replace the data set and table Xml.
    Dim l_elements As IEnumerable(Of Xml.Linq.XElement) = EditorService.Profile.DataSets.Descendants(l_name).Where(Function(e) CStr(e.Attribute(l_id)) = DataTable.Id).Select(Function(e) e)
    ' Only the first element whose Id matches is replaced. If none matches, nothing is written
    ' and the profile is not saved.
    If l_elements.Count > 0 Then
      Dim l_element As Xml.Linq.XElement = l_elements.First
      Dim l_xml As Xml.Linq.XElement = DataTable.ToXml
      l_element.ReplaceWith(l_xml)
      Dim l_fileInfo As New IO.FileInfo(EditorService.Profile.FullPath)
      EditorService.Profile.Save()
    End If

  End Sub

End Class

''' <summary>
''' Base for editors whose table is backed by a data source. It keeps the source but adds no
''' commit logic.
''' </summary>
Public Class DataSourceBoundDataTableEditor
  Inherits DataTableEditor

  Friend Sub New(ByVal editorService As DataTableEditorService, ByVal dataTable As DataTable, ByVal dataTableSource As DataSource.DataTableSource)
    MyBase.New(editorService, dataTable)
    _dataTableSource = dataTableSource
  End Sub

#Region " Public Properties "

  Private _dataTableSource As DataSource.DataTableSource
  Public ReadOnly Property DataTableSource() As DataSource.DataTableSource
    Get
      Return _dataTableSource
    End Get
  End Property

#End Region

End Class

''' <summary>
''' Editors for tables loaded from a file. The source must be a DataFile inside a
''' FileSystemDataSource, or the DirectCasts in Initialize throw.
''' </summary>
Public Class FileBoundDataTableEditor
  Inherits DataSourceBoundDataTableEditor

  Friend Sub New(ByVal editorService As DataTableEditorService, ByVal dataTable As DataTable, ByVal dataTableSource As DataSource.DataTableSource)
    MyBase.New(editorService, dataTable, dataTableSource)
    ' Called here rather than in the base constructor, because the override reads
    ' DataTableSource, which is only set after MyBase.New returns.
    Initialize()
  End Sub

  ''' <summary>
  ''' Same rule as for the profile, applied to the data file: the file or, if it is absent, its
  ''' directory must not be read-only.
  ''' </summary>
  Public Overrides ReadOnly Property CanBeLaunched() As Boolean
    Get
      Dim l_file As New IO.FileInfo(FullPathToDataFile)
      If l_file.Exists Then
        If (l_file.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then Return False Else Return True
      Else
        If (l_file.Directory.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then Return False Else Return True
      End If
    End Get
  End Property

  ''' <summary>
  ''' A bare FileName is placed in the data source's directory. For example, "mats.txt" with
  ''' DirectoryName "C:\Data" gives "C:\Data\mats.txt".
  ''' </summary>
  Protected Overrides Sub Initialize()
    MyBase.Initialize()
    With DirectCast(Me.DataTableSource, DataSource.DataFile)
      Dim l_fileSystemDataSource As DataSource.FileSystemDataSource = DirectCast(.DataSource, DataSource.FileSystemDataSource)
      Dim l_datafile As String = .FileName
      Dim l_directory As String = IO.Path.GetDirectoryName(l_datafile)
      If String.IsNullOrEmpty(l_directory) Then
        l_directory = l_fileSystemDataSource.DirectoryName
      End If
      ' Adds a separator only when it is missing, so "C:\Data" and "C:\Data\" give the same
      ' path.
      If Not l_directory.EndsWith(IO.Path.DirectorySeparatorChar) Then
        l_directory &= IO.Path.DirectorySeparatorChar
      End If
      _fullPathToDataFile = l_directory & IO.Path.GetFileName(l_datafile)
    End With
  End Sub

  Public Overrides Sub CommitChanges()
    ' Runs DataTable.Update on the editor's thread. From any other thread the call blocks in
    ' Dispatcher.Invoke and re-enters this method there.
    If Me.CheckAccess Then
      DataTable.Update()
    Else
      Me.Dispatcher.Invoke(New Action(AddressOf CommitChanges))
    End If
  End Sub

#Region " Public Properties "

  Private _fullPathToDataFile As String
  Public ReadOnly Property FullPathToDataFile() As String
    Get
      Return _fullPathToDataFile
    End Get
  End Property

#End Region

End Class

''' <summary>
''' Chosen by the service only for sources whose exact type is TextFile.
''' </summary>
Public Class TextFileEditor
  Inherits FileBoundDataTableEditor

  Friend Sub New(ByVal editorService As DataTableEditorService, ByVal dataTable As DataTable, ByVal dataTableSource As DataSource.DataTableSource)
    MyBase.New(editorService, dataTable, dataTableSource)
  End Sub

End Class

''' <summary>
''' Chosen by the service only for sources whose exact type is XmlFile.
''' </summary>
Public Class XmlFileEditor
  Inherits FileBoundDataTableEditor

  Friend Sub New(ByVal editorService As DataTableEditorService, ByVal dataTable As DataTable, ByVal dataTableSource As DataSource.DataTableSource)
    MyBase.New(editorService, dataTable, dataTableSource)
  End Sub

End Class

Public Class MaterialEditor
  Inherits FileBoundDataTableEditor

  Friend Sub New(ByVal editorService As DataTableEditorService, ByVal dataTable As DataTable, ByVal dataTableSource As DataSource.DataTableSource)
    MyBase.New(editorService, dataTable, dataTableSource)
  End Sub

End Class

''' <summary>
''' Does not call Initialize, so pending changes are not accepted at construction and
''' CanBeLaunched is always True.
''' </summary>
Public Class QueryTableEditor
  Inherits DataSourceBoundDataTableEditor

  Friend Sub New(ByVal editorService As DataTableEditorService, ByVal dataTable As DataTable, ByVal dataTableSource As DataSource.DataTableSource)
    MyBase.New(editorService, dataTable, dataTableSource)
  End Sub

End Class
