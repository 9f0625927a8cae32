' Lets the user pick a folder of part, assembly and drawing files, reads every file found and
' records each document's custom property values for the later property pages. Choosing a folder
' through BrowseModelFolderCommand starts the scan. The scan clears the previous results, disables
' navigation and the browse command, reads files one at a time off the UI thread and re-enables
' the commands when done. Each read document becomes a DocumentPresenter placed in the collection
' for its type and in AllDocuments, which the pages further on read. StopCommand ends a scan
' between files.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports SolbeLia.Library
Imports System.Windows.Forms
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Cad.Document

Namespace SolbeLia.ObveVik
Public Class UseExistingModelsPage
    Inherits ProfileWizardPage
    ''' <summary>
    ''' Created on first request and reused, so returning to this page and advancing again keeps the
    ''' same drawings selection page.
    ''' </summary>
    Private _nextPage As SelectDrawingsPage
    ''' <summary>
    ''' Gets or sets a value that indicates whether to include subfolders in the read operation.
    ''' </summary>
    Private _includeSubFolders As Boolean = True
    ''' <summary>
    ''' Gets or sets a value that indicates whether the object is busy.
    ''' </summary>
    Private _isBusy As Boolean = False
    ''' <summary>
    ''' Gets or sets the total number of documents found in the model folder.
    ''' </summary>
    Private _documentCount As Integer = 0
    ''' <summary>
    ''' Gets or sets the current document index.
    ''' </summary>
    Private _currentDocumentIndex As Integer = 0
    ''' <summary>
    ''' Defines whether the reading of documents should be aborted.
    ''' </summary>
    Private _stopRequested As Boolean = False
    ''' <summary>
    ''' Executing it only sets _stopRequested, which the scan checks before each file, so the
    ''' document being read is finished before the scan stops.
    ''' </summary>
    Private WithEvents _stopCommand As New SimpleCommand(Me.ServiceContainer, Nothing) With {.CanExecute = True}
    ''' <summary>
    ''' Collects all of the part documents.
    ''' </summary>
    Private _parts As New ObservableCollection(Of DocumentPresenter)
    ''' <summary>
    ''' Collects all of the assembly documents.
    ''' </summary>
    Private _assemblies As New ObservableCollection(Of DocumentPresenter)
    ''' <summary>
    ''' Collects all of the drawing documents.
    ''' </summary>
    Private _drawings As New ObservableCollection(Of DocumentPresenter)
    ''' <summary>
    ''' Container collection that includes all of the user-selected documents.
    ''' </summary>
    Private _allDocuments As New ObservableCollection(Of DocumentPresenter)
    Private _modelFolder As String
    Private WithEvents _browseModelFolderCommand As New SimpleCommand(Me.ServiceContainer, Nothing) With {.CanExecute = True}
    Private _cancellationTokenSource As CancellationTokenSource
    Private _currentTask As Global.System.Threading.Tasks.Task

    Public Sub New(ByVal parent As ProfileWizardPresenter, ByVal previousPage As WizardPagePresenter)
        MyBase.New(parent, previousPage)
        Me.Title = "Open Documents"
    End Sub

    Public Overrides Function GetNextPage(ByVal previousPage As WizardPagePresenter) As WizardPagePresenter
        If _nextPage Is Nothing Then
            'Create and store a new instance (the next page):
            _nextPage = New SelectDrawingsPage(Me.Parent, Me)
        End If
        'Return the stored instance (next page):
        Return _nextPage
    End Function

    Public Property IncludeSubFolders As Boolean
        Get
            Return _includeSubFolders
        End Get
        Set(ByVal value As Boolean)
            If _includeSubFolders <> value Then
                _includeSubFolders = value
                OnPropertyChanged(New PropertyChangedEventArgs("IncludeSubFolders"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' True from the start of a scan until all commands have been re-enabled at its end.
    ''' </summary>
    Public Property IsBusy As Boolean
        Get
            Return _isBusy
        End Get
        Set(ByVal value As Boolean)
            If _isBusy <> value Then
                _isBusy = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsBusy"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counts every file found, including names starting with "~$" that the scan skips.
    ''' </summary>
    Public Property DocumentCount As Integer
        Get
            Return _documentCount
        End Get
        Set(ByVal value As Integer)
            If _documentCount <> value Then
                _documentCount = value
                OnPropertyChanged(New PropertyChangedEventArgs("DocumentCount"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' One-based: while the k-th file is handled it equals k, and after a full scan of 3 files with
    ''' none skipped it ends at 4. Skipped "~$" files leave it unchanged.
    ''' </summary>
    Public Property CurrentDocumentIndex As Integer
        Get
            Return _currentDocumentIndex
        End Get
        Set(ByVal value As Integer)
            If _currentDocumentIndex <> value Then
                _currentDocumentIndex = value
                OnPropertyChanged(New PropertyChangedEventArgs("CurrentDocumentIndex"))
            End If
        End Set
    End Property

    Public ReadOnly Property StopCommand As SimpleCommand
        Get
            Return _stopCommand
        End Get
    End Property

    Protected ReadOnly Property PreviousPage As WelcomePagePresenter
        Get
            Return MyBase.PreviousPage
        End Get
    End Property

    ReadOnly Property Parts As ObservableCollection(Of DocumentPresenter)
        Get
            Return _parts
        End Get
    End Property
    ReadOnly Property Assemblies As ObservableCollection(Of DocumentPresenter)
        Get
            Return _assemblies
        End Get
    End Property
    ReadOnly Property Drawings As ObservableCollection(Of DocumentPresenter)
        Get
            Return _drawings
        End Get
    End Property
    ReadOnly Property AllDocuments As ObservableCollection(Of DocumentPresenter)
        Get
            Return _allDocuments
        End Get
    End Property

    ''' <summary>
    ''' The setter is private and raises a change notification even when the value is unchanged.
    ''' Only the browse command sets it.
    ''' </summary>
    Public Property ModelFolder As String
        Get
            Return _modelFolder
        End Get
        Private Set(value As String)
            _modelFolder = value
            OnPropertyChanged(New PropertyChangedEventArgs("ModelFolder"))

        End Set
    End Property
    Public ReadOnly Property BrowseModelFolderCommand As SimpleCommand
        Get
            Return _browseModelFolderCommand
        End Get
    End Property
    ''' <summary>
    ''' The dialog opens at the current model folder, or at the user's Documents folder when none is
    ''' set yet. Cancelling leaves the folder and collected documents untouched. Confirming stores
    ''' the folder and starts a new scan, which hands control back here at its first Await, so the
    ''' dialog is disposed while reading continues.
    ''' </summary>
    Private Sub _browseFolderCommand_Executed(sender As Object, e As EventArgs) Handles _browseModelFolderCommand.Executed
        Using fileBrowser As New FolderBrowserDialog
            If Not String.IsNullOrEmpty(Me.ModelFolder) Then
                fileBrowser.SelectedPath = Me.ModelFolder
            Else
                fileBrowser.SelectedPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            End If
            Dim result = fileBrowser.ShowDialog()
            If result <> DialogResult.OK Then Exit Sub
            Me.ModelFolder = fileBrowser.SelectedPath
            ReadDocumentsFromModelFolderAsync()
        End Using
    End Sub

    Private Sub _stopCommand_Executed(sender As Object, e As EventArgs) Handles _stopCommand.Executed
        _stopRequested = True
    End Sub

    Public Sub Cancel()
        If _cancellationTokenSource IsNot Nothing Then
            _cancellationTokenSource.Cancel()
            _currentTask.Wait()
            _cancellationTokenSource.Dispose()
            _currentTask.Dispose()
            _currentTask = Nothing
        End If

    End Sub
    ''' <summary>
    ''' For each custom property the value list starts with the value outside any configuration,
    ''' then adds values from at most the first five configurations, skipping empty values and
    ''' duplicates. For example, a general value "A" and configurations giving "A", "B", "" and "B"
    ''' produce ["A","B"].
    ''' </summary>
    Private Sub ProcessDocument(ByVal doc As IDocument)
        Dim docP As New DocumentPresenter(Me.ServiceContainer, doc)
        Dim feature = doc.Features("CustomProperties")
        For Each key In feature.Parameters.Keys
            Dim valueList As New List(Of String)
            docP.Properties.Add(key, valueList)
            Dim value As String = CStr(feature.Parameter(key).Value)
            If Not String.IsNullOrEmpty(value) Then
                valueList.Add(value)
            End If
            Dim configIndex = 0
            For Each cfgKey In doc.Configurations.Keys
                ' Incrementing before the test lets configurations 1 to 5 through and leaves the
                ' loop on the sixth.
                configIndex += 1
                If configIndex > 5 Then Exit For
                value = CStr(feature.Parameter(key, cfgKey).Value)
                If Not String.IsNullOrEmpty(value) AndAlso Not valueList.Contains(value) Then
                    valueList.Add(value)
                End If
            Next
        Next
        ' A document of any other type is added only to AllDocuments.
        Select Case doc.Type
            Case DocumentType.Part
                _parts.Add(docP)
            Case DocumentType.Assembly
                _assemblies.Add(docP)
            Case DocumentType.Drawing
                _drawings.Add(docP)
        End Select
        _allDocuments.Add(docP)
    End Sub

    Public Overrides Sub Activate()
        MyBase.Activate()
        ' Back is disabled here, and Next stays disabled until a folder scan finishes.
        Parent.ShowPreviousPageCommand.CanExecute = False
        Parent.ShowNextPageCommand.CanExecute = False
        Parent.CancelCommand.CanExecute = True
    End Sub

    Public Overrides Sub [Resume]()
        ' Resuming from a later page means documents were already collected, so Next is enabled
        ' without a new scan.
        MyBase.Resume()
        Parent.ShowPreviousPageCommand.CanExecute = False
        Parent.ShowNextPageCommand.CanExecute = True
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private Async Sub ReadDocumentsFromModelFolderAsync()
        Me.IsBusy = True
        Me.Parent.ShowNextPageCommand.CanExecute = False
        Me.Parent.CancelCommand.CanExecute = False
        Me.BrowseModelFolderCommand.CanExecute = False
        ' Clearing first makes a new scan replace the previous results instead of adding to them.
        Me._parts.Clear()
        Me._assemblies.Clear()
        Me._drawings.Clear()
        Me._allDocuments.Clear()

        Dim [option] As IO.SearchOption
        If _includeSubFolders = True Then
            [option] = SearchOption.AllDirectories
        Else
            [option] = SearchOption.TopDirectoryOnly
        End If
        Dim allFiles As New List(Of String)
        Dim selectedFiles As String()
        ' Each search can throw, for example on a missing folder or an inaccessible subfolder. The
        ' error is logged and the scan continues with whatever was collected before the failing
        ' search, so a failure in the assembly search still keeps the part files.
        Try
            selectedFiles = IO.Directory.GetFiles(Me.ModelFolder, "*.sldprt", [option])
            allFiles.AddRange(selectedFiles)
            selectedFiles = IO.Directory.GetFiles(Me.ModelFolder, "*.sldasm", [option])
            allFiles.AddRange(selectedFiles)
            selectedFiles = IO.Directory.GetFiles(Me.ModelFolder, "*.slddrw", [option])
            allFiles.AddRange(selectedFiles)
        Catch ex As Exception
            Trace.TraceError("{0}", ex.ToString, Me.GetType.Name)
        End Try
        Me.DocumentCount = allFiles.Count
        Me.CurrentDocumentIndex = 1
        Dim arrayOfFiles = allFiles.ToArray
        For Each docPath As String In arrayOfFiles
            If _stopRequested = True Then Exit For
            If IO.Path.GetFileName(docPath).StartsWith("~$") Then Continue For
            Dim doc As IDocument = Nothing
            Try
                doc = Me.DocumentContextService.GetDocument(docPath, DocumentContextType.FileSystem)
                ' The read runs on a thread-pool task so the UI stays responsive. Execution then
                ' resumes on the caller's context, so ProcessDocument updates the bound
                ' collections from there.
                Await Global.System.Threading.Tasks.Task.Factory.StartNew(Sub()
                                                doc.Read(CancellationToken.None)
                                            End Sub)
                doc.OpenConnection(True)
                ProcessDocument(doc)
            Catch ex As Exception
                Trace.TraceError("{0}", ex.ToString, Me.GetType.Name)
            Finally
                ' Closing in Finally releases the connection even when ProcessDocument throws.
                If doc IsNot Nothing AndAlso doc.ConnectionIsOpen Then doc.CloseConnection()
            End Try
            Me.CurrentDocumentIndex += 1
        Next
        ' Without this reset the next scan would stop before its first file. A stopped scan keeps
        ' the documents read so far and ends in the same re-enabled state as a complete one.
        _stopRequested = False 'reset the stop request
        'Allow the user to cancel after the model folder has been read:
        Me.Parent.CancelCommand.CanExecute = True
        'Allow the user to re-assign the model folder:
        Me.BrowseModelFolderCommand.CanExecute = True
        'Allow the user to advance to the next page:
        Me.Parent.ShowNextPageCommand.CanExecute = True
        Me.IsBusy = False

    End Sub

End Class
End Namespace
