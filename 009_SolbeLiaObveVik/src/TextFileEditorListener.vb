Imports System.IO

Namespace SolbeLia.ObveVik
''' <summary>
''' Provides a watcher for the designated text file which fires OnListChanged whenever it is modified.
''' </summary>
Public Class TextFileEditorListener
  Inherits ListEditorListener

  Friend Sub New(ByVal filePath As String)
    ' Sets the backing field of the read-only FilePath auto-property.
    _filePath = filePath
    Dim directoryPath = Path.GetDirectoryName(filePath)
    Dim fileName = Path.GetFileName(filePath)
    _watcher = New FileSystemWatcher(directoryPath, fileName)
    ' Only last-write changes are watched, and only Changed is handled, so renames and deletions
    ' of the file go unreported.
    _watcher.NotifyFilter = NotifyFilters.LastWrite
    _watcher.EnableRaisingEvents = True
  End Sub

  ''' <summary>
  ''' The path to the file being monitored.
  ''' </summary>
  Public ReadOnly Property FilePath As String

  Private WithEvents _watcher As FileSystemWatcher

  Protected Overrides Sub Dispose(disposing As Boolean)
    MyBase.Dispose(disposing)
    If _watcher IsNot Nothing Then
      _watcher.Dispose()
      _watcher = Nothing
    End If
  End Sub

  Private Sub _watcher_Changed(sender As Object, e As FileSystemEventArgs) Handles _watcher.Changed
    ' Raised on a thread-pool thread, and a single save can fire this more than once.
    OnListChanged(EventArgs.Empty)
  End Sub
End Class
End Namespace
