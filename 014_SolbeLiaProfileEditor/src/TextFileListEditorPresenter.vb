' Edits a list section backed by a text file and keeps its table in step with the file settings.
' Changes to the file name, separator or encoding are filtered from PropertyChanged, throttled and
' marshalled to the dispatcher before ReadTable runs. ReadTable synchronizes the section's table
' on a worker thread, then lets the base class read it, and sets IsValid and ErrorMessage from the
' outcome. DefaultDirectoryName supplies a starting folder.
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks
Imports SolbeLia.ObveVik
Imports System.Reactive.Linq
Imports System.Reactive.Concurrency
Imports System.Reactive.Subjects
Imports System.Reactive



Public Class TextFileListEditorPresenter

  Inherits ListEditorPresenter(Of TextFileSection)

#Region " Private data "

  Private updateTableSubscription As IDisposable

#End Region

#Region " Constructors "

  Friend Sub New(section As TextFileSectionPresenter, editorClosed As EditorClosedDelegate)

        MyBase.New(section, editorClosed)
    End Sub

#End Region

#Region " Public methods "

#Region " Public properties "

    Public ReadOnly Property DefaultDirectoryName As String
        Get

            Dim path As String
            ' Uses the parent folder's path, then the profile's directory, then My Documents, and
            ' adds a trailing separator, so C:\Data comes back as C:\Data\. DirectCast throws if
            ' the parent is not a data folder presenter.
            Dim parentSection As DataFolderSectionPresenter = DirectCast(Me.SectionPresenter.Parent, DataFolderSectionPresenter)
            If parentSection.Section.Path Is Nothing Then

                If String.IsNullOrEmpty(Me.SectionPresenter.Section.RootSection.Profile.DirectoryName) Then

                    path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                Else
                    path = Me.SectionPresenter.Section.RootSection.Profile.DirectoryName
                End If
            Else
                If parentSection.Section.Path Is Nothing Then

                    path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                Else
                    path = parentSection.Section.Path.FullName
                End If
            End If

            If Not path.EndsWith($"{System.IO.Path.DirectorySeparatorChar}") Then
                path = $"{path}{System.IO.Path.DirectorySeparatorChar}"
            End If

            Return path
        End Get
    End Property

  Protected Overrides Sub AttachThrottledEvents()

    Dim propertyChangedEvents = Observable.FromEventPattern(Of PropertyChangedEventArgs)(Me, NameOf(Me.PropertyChanged)).
      Where(Function(e) {
              NameOf(TextFileSection.FileName),
              NameOf(TextFileSection.Separator),
              NameOf(TextFileSection.Encoding)}.
              Contains(e.EventArgs.PropertyName)).
      Select(Function(e) e)

    ' A matching change goes through only after one second with no further match, so a burst of
    ' typing causes a single read. A change that arrives while a read is running is skipped.
    Me.updateTableSubscription = propertyChangedEvents.
        Throttle(TimeSpan.FromSeconds(1)).
        ObserveOnDispatcher().
        Subscribe(Sub()
                    If Not Me.IsReadingTable Then
                      Me.ReadTable()
                    End If
                  End Sub)
  End Sub

  Protected Overrides Sub Dispose(disposing As Boolean)

    MyBase.Dispose(disposing)

    Me.updateTableSubscription.Dispose()
  End Sub


#End Region

#End Region

#Region " Private methods "

  Private Sub UpdateTable()

    MyBase.ReadTable()
  End Sub

  ''' <summary>
  ''' Async Sub, so callers cannot await it. IsValid becomes true only after both the worker-thread
  ''' sync and the base read succeed, and Finally clears IsReadingTable even on failure.
  ''' </summary>
  Protected Overrides Async Sub ReadTable()

    Try
      Me.IsReadingTable = True
      Me.ErrorMessage = String.Empty
      Me.IsValid = False

      Using cancellationTokenSource As New CancellationTokenSource()

        Await Task.Run(Sub() Me.SectionPresenter.Section.SynchronizeTable(cancellationTokenSource.Token, Nothing))
      End Using

      UpdateTable()
      Me.IsValid = True
    Catch ex As Exception

      Me.ErrorMessage = ex.Message
    Finally

      Me.IsReadingTable = False
    End Try
  End Sub


#End Region

End Class
