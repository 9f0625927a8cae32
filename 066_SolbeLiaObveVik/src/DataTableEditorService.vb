Imports System.Windows
Imports SolbeLia.Interfaces
Imports SolbeLia.Data.DataSource
Imports SolbeLia.Cad.Document

  ''' <summary>
  ''' The <b>DataTableEditorService</b> class provides functionality for launching editors that modify the contents of a data table.
  ''' </summary>
  ''' <remarks>
  ''' A data table editor either is launched by chrome (like the resource navigator), or it is launched by specialized Modes, like the Materials Mode.
  ''' In the first case, the <see cref="DataTableEditorService"/> shows a pop-up screen and an instance of the <see cref="DataTableEditor"/> to handle the data table.
  ''' In the latter case, the Mode directly uses the <see cref="DataTableEditor"/> as a ViewModel to display the user interface of the editor.
  ''' </remarks>
Public Class DataTableEditorService
  Inherits DependencyObject
  Implements IDataTableEditorService
  Implements IDisposable

#Region " Private Fields "

  Private _profile As Profile
  Private _datasets As Data.DataSetDictionary
  Private _dataSources As Data.DataSource.DataSourceDictionary

  ''' <summary>
  ''' Editors whose user interface a handler accepted. Each stays here until it raises Finished or
  ''' the service is disposed.
  ''' </summary>
  Private _editors As New List(Of DataTableEditor)

#End Region

#Region " Constructor "

  Public Sub New(ByVal profile As Profile, ByVal dataSets As Data.DataSetDictionary, ByVal dataSources As Data.DataSource.DataSourceDictionary)
    _profile = profile
    _datasets = dataSets
    _dataSources = dataSources
  End Sub

#End Region

#Region " Public Properties "

  Public ReadOnly Property Profile() As Profile
    Get
      Return _profile
    End Get
  End Property

  Public ReadOnly Property Datasets() As Data.DataSetDictionary
    Get
      Return _datasets
    End Get
  End Property

  Public ReadOnly Property DataSources() As Data.DataSource.DataSourceDictionary
    Get
      Return _dataSources
    End Get
  End Property

#End Region

#Region " Public Methods "

  ''' <summary>
  ''' Returns <see langword="true"/> if the requested editor can be launched by the <see cref="DataTableEditorService"/>; otherwise <see langword="false"/>.
  ''' </summary>
  ''' <remarks>The inquiry is asked of the actual editor, so that it can check permissions.</remarks>
  Public Function CanLaunchEditor(ByVal dataSetRef As String, ByVal dataTableRef As String) As Boolean Implements IDataTableEditorService.CanLaunchEditor
    ' Any exception while building or asking the editor is written to the trace and reported as
    ' not launchable rather than thrown.
    Try
      Dim l_editor As DataTableEditor = CreateEditor(dataSetRef, dataTableRef)
      ' CreateEditor returns Nothing when the data set or table is not found, or when the source
      ' is neither a TextFile nor an XmlFile.
      If l_editor Is Nothing Then Return False Else Return l_editor.CanBeLaunched
    Catch ex As Exception
      Trace.WriteLine("Cannot launch editor: " & ex.ToString)
      Return False
    End Try
  End Function

  Public Sub LaunchEditor(ByVal dataSetRef As String, ByVal dataTableRef As String) Implements IDataTableEditorService.LaunchEditor
    ' Exceptions from CreateEditor reach the caller here. The editor in the event args can be
    ' Nothing when the table is not found.
    Dim l_editor As DataTableEditor = CreateEditor(dataSetRef, dataTableRef)
    Dim l_args As New RequestEditorUserInterfaceEventArgs(l_editor)
    OnRequestEditorUserInterface(l_args)
    ' Only an editor that a handler marked as handled is tracked and hooked. Otherwise the service
    ' keeps no reference to it.
    If l_args.Handled Then
      _editors.Add(l_editor)
      AddHandler l_editor.Finished, AddressOf EditorFinished
    End If
  End Sub

#End Region

#Region " Private Methods "

  Private Function GetDataSource(ByVal dataTable As System.Data.DataTable) As Data.DataSource.DataSource
    For Each l_dataSource As Data.DataSource.DataSource In _dataSources.Values
      If l_dataSource.DataSet Is dataTable.DataSet Then Return l_dataSource
    Next
    Return Nothing
  End Function

  Private Function GetDataTableSource(ByVal dataTable As Data.DataTable) As Data.DataSource.DataTableSource
    Dim l_dataSource As Data.DataSource.DataSource = GetDataSource(dataTable)
    For Each l_dataTableSource As Data.DataSource.DataTableSource In l_dataSource.DataTableSources
      If String.Equals(l_dataTableSource.TableRef, dataTable.TableName) Or String.Equals(l_dataTableSource.TableRef, dataTable.Id) Then
        Return l_dataTableSource
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' With no source, the table gets an UnboundDataTableEditor that saves into the profile. A
  ''' TextFile or XmlFile source gets the matching file editor.
  ''' </summary>
  Private Function CreateEditor(ByVal dataSetRef As String, ByVal dataTableRef As String) As DataTableEditor
    Dim l_editor As DataTableEditor = Nothing
    Dim l_dataSet As Data.DataSet = _datasets(dataSetRef)
    If l_dataSet IsNot Nothing Then
      Dim l_dataTable As System.Data.DataTable = l_dataSet.TableByTableNameOrId(dataTableRef)
      If l_dataTable IsNot Nothing Then
        Dim l_source As Data.DataSource.DataTableSource = DataSources.GetDataTableSource(DirectCast(l_dataTable, Data.DataTable))
        If l_source Is Nothing Then
          l_editor = New UnboundDataTableEditor(Me, DirectCast(l_dataTable, Data.DataTable))
        Else
          ' The type comparison is exact, so a subclass of TextFile or XmlFile matches neither
          ' line and leaves the editor as Nothing.
          If l_source.GetType Is GetType(TextFile) Then l_editor = New TextFileEditor(Me, DirectCast(l_dataTable, Data.DataTable), DirectCast(l_source, DataFile))
          If l_source.GetType Is GetType(XmlFile) Then l_editor = New XmlFileEditor(Me, DirectCast(l_dataTable, Data.DataTable), DirectCast(l_source, DataFile))
        End If
      End If
    End If
    Return l_editor
  End Function

  ''' <summary>
  ''' Stops tracking and unhooks an editor once it finishes. Finished from an editor that is not
  ''' tracked is ignored, and the editor is not disposed here.
  ''' </summary>
  Private Sub EditorFinished(ByVal sender As Object, ByVal e As EventArgs)
    Dim l_editor As DataTableEditor = CType(sender, DataTableEditor)
    If _editors.Contains(l_editor) Then
      _editors.Remove(l_editor)
      RemoveHandler l_editor.Finished, AddressOf EditorFinished
    End If
  End Sub

#End Region

#Region " Events "

  Public Event RequestEditorUserInterface As EventHandler(Of RequestEditorUserInterfaceEventArgs)

  ''' <summary>
  ''' Handlers set Handled to True when they show the editor. LaunchEditor reads the flag only after
  ''' every handler has run.
  ''' </summary>
  Protected Sub OnRequestEditorUserInterface(ByVal e As RequestEditorUserInterfaceEventArgs)
    RaiseEvent RequestEditorUserInterface(Me, e)
  End Sub

#End Region

  ' To detect redundant calls
  Private disposedValue As Boolean = False

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        ' _profile is kept. Only the dictionaries and the tracked editors are released.
        _datasets = Nothing
        _dataSources = Nothing
        ' Loops over a copy, so the list can change during the loop without breaking enumeration.
        Dim l_editors As DataTableEditor() = _editors.ToArray
        For Each l_editor As DataTableEditor In l_editors
          l_editor.Dispose()
        Next
        _editors.Clear()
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
