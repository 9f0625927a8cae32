' Builds the presenters for one table item's print and file outputs, along with the checks that
' flag bad output file names and directories. Each output presenter registers an update delegate
' with the table view under a key of the form "definitionId@itemId". Status changes and messages
' sent to that key reach the output's own message list and also the parent item. Each output turns
' itself into batch process steps. PrintModePresenter connects profile, target-directory and
' multiplier changes to the active print grid, and it regenerates every item's output presenters
' when these change.
Imports System.Threading

Namespace SolbeLia.ObveVik
Public Class EmptyOutputFileFileNameMessage
    Inherits OutputFileValidationMessage

    Friend Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, outputTypePresenter As PrintModeOutputTypePresenter)
        MyBase.New(modePresenter, item, outputTypePresenter)
    End Sub

    ''' <summary>
    ''' Returns False only when the output's name is null or empty, which is the case that Message
    ''' reports.
    ''' </summary>
    Protected Overrides Function OnValidateFile(p As PrintModeOutputFilePresenter) As Boolean
        If String.IsNullOrEmpty(p.Name) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides ReadOnly Property Message As String
        Get
            Return String.Format("'{0}' file name is empty.", OutputType.DisplayName)
        End Get
    End Property
End Class

Public Class EmptyOutputDirectoryNameMessage
    Inherits OutputFileValidationMessage

    Friend Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, outputTypePresenter As PrintModeOutputTypePresenter)
        MyBase.New(modePresenter, item, outputTypePresenter)
    End Sub

    ''' <summary>
    ''' Uses IsNullOrWhiteSpace, so a directory part made only of blanks is treated as empty.
    ''' DirectoryName is empty when FullPath has no separator, so a bare "a.pdf" fails this check.
    ''' </summary>
    Protected Overrides Function OnValidateFile(p As PrintModeOutputFilePresenter) As Boolean
        If String.IsNullOrWhiteSpace(p.DirectoryName) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides ReadOnly Property Message As String
        Get
            Return String.Format("'{0}' directory name is empty.", OutputType.DisplayName)
        End Get
    End Property
End Class

Public Class InvalidOutputFileNameCharactersMessage
    Inherits OutputFileValidationMessage

    Friend Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, outputTypePresenter As PrintModeOutputTypePresenter)
        MyBase.New(modePresenter, item, outputTypePresenter)
    End Sub

    Protected Overrides Function OnValidateFile(p As PrintModeOutputFilePresenter) As Boolean
        ' Blank names are passed here on purpose so that this check and
        ' EmptyOutputFileFileNameMessage do not both report the same empty name.
        If String.IsNullOrWhiteSpace(p.Name) Then
            Return True
        End If
        ' For example, "a?.pdf" contains '?', which is in GetInvalidFileNameChars, so IndexOfAny
        ' returns 1 and the check returns False.
        Return p.Name.IndexOfAny(IO.Path.GetInvalidFileNameChars) = -1
    End Function

    Public Overrides ReadOnly Property Message As String
        Get
            Return String.Format("'{0}' file name contains invalid characters.", OutputType.DisplayName)
        End Get
    End Property
End Class

Public Class InvalidOutputDirectoryNameCharactersMessage
    Inherits OutputFileValidationMessage

    Friend Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, outputTypePresenter As PrintModeOutputTypePresenter)
        MyBase.New(modePresenter, item, outputTypePresenter)
    End Sub

    Protected Overrides Function OnValidateFile(p As PrintModeOutputFilePresenter) As Boolean
        ' The guard tests FullPath, but the character test below runs on DirectoryName. These are
        ' the computed directory part and the same path as checked by Exists.
        If String.IsNullOrWhiteSpace(p.FullPath) Then
            Return True
        End If
        Return p.DirectoryName.IndexOfAny(System.IO.Path.GetInvalidPathChars) = -1
    End Function

    Public Overrides ReadOnly Property Message As String
        Get
            Return String.Format("'{0}' directory name contains invalid characters.", OutputType.DisplayName)
        End Get
    End Property

    Public Overrides ReadOnly Property DetailedMessage As String
        Get
            ' Falls back to the short Message when the output is not a file presenter, because
            ' only file outputs have a path to show.
            Dim p = TryCast(OutputType, PrintModeOutputFilePresenter)
            If p Is Nothing Then Return Message
            ' Uses PathHelper rather than the DirectoryName property to extract the directory
            ' shown in the detailed text.
            Dim directoryPath = PathHelper.GetDirectoryName(p.FullPath)
            Return String.Format("'{0}' directory name contains invalid characters: {1}", OutputType.DisplayName, directoryPath)
        End Get
    End Property
End Class

Public MustInherit Class PrintModeOutputTypePresenter
    Inherits SolbeLia.Library.PresenterBase

    Private _parentItem As TableViewItemPresenter
    Private _definition As PrintModeOutputSection
    Private _id As String
    Private _presenterId As String
    Private _displayName As String
    Private _Messages As New Collections.ObjectModel.ObservableCollection(Of String)
    ''' <summary>
    ''' Starts as New. The constructor may replace it with a pending status that the table view
    ''' stored before this presenter existed.
    ''' </summary>
    Private _status As OutputTypeStatus = OutputTypeStatus.[New]
    Private _ValidationMessages As New Collections.ObjectModel.ObservableCollection(Of BatchModeItemValidationMessagePresenter)

    Public Sub New(parent As TableViewItemPresenter, definition As PrintModeOutputSection)
        ' Shares the parent item's service container, so the commands and dispatcher access on
        ' this presenter resolve from the same services as the item.
        MyBase.New(parent.ServiceContainer)
        _definition = definition
        _parentItem = parent
        _id = definition.Id
        ' Gives a key unique per output and item. For example, definition "pdf" on item "42" gives
        ' "pdf@42". The same key is used to register, to look up pending status, and to unregister
        ' in Dispose.
        _presenterId = String.Format("{0}@{1}", definition.Id, parent.Id)
        _displayName = definition.Name
        parent.TableView.RegisterOutputUpdateDelegate(_presenterId, AddressOf Update)
        ' Pending status is a tuple. Item2 is the status and Item3 is a message, and both are
        ' applied here. Item1 is a path, which only PrintModeOutputFilePresenter reads.
        Dim pendingStatus = parent.TableView.GetPendingOutputStatus(_presenterId)
        If pendingStatus IsNot Nothing Then
            _status = pendingStatus.Item2
            AddMessage(pendingStatus.Item3)
        End If
    End Sub

    ''' <summary>
    ''' Called by the table view through the delegate registered in the constructor. A null status
    ''' leaves Status as it is, and an empty message adds nothing anywhere.
    ''' </summary>
    Protected Overridable Sub Update(status As OutputTypeStatus?, message As String)
        If status IsNot Nothing Then Me.Status = status.Value

        Dim item = ParentItem
        If Not String.IsNullOrEmpty(message) Then
            AddMessage(message)
            Dim mode = CType(item.TableView.Mode.Presenter, BatchModePresenter)
            ' Only an explicit Error status produces a GeneralError on the parent item. A message
            ' arriving with a null status or any other status becomes an InfoMessage.
            If status IsNot Nothing AndAlso status = OutputTypeStatus.Error Then
                item.AddMessage(New GeneralError(mode, item, message, Nothing), True)
            Else
                item.AddMessage(New InfoMessage(mode, item, message), True)
            End If
        End If
    End Sub

    Public ReadOnly Property ParentItem As TableViewItemPresenter
        Get
            Return _parentItem
        End Get
    End Property

    Public ReadOnly Property Definition As PrintModeOutputSection
        Get
            Return _definition
        End Get
    End Property

    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property PresenterId As String
        Get
            Return _presenterId
        End Get
    End Property

    Public Overridable ReadOnly Property DisplayName As String
        Get
            Return _displayName
        End Get
    End Property

    Public Property Messages As Collections.ObjectModel.ObservableCollection(Of String)
        Get
            Return _Messages
        End Get
        Set(value As Collections.ObjectModel.ObservableCollection(Of String))
            _Messages = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing here. Subclasses may override it.
    ''' </summary>
    Public Overridable Sub Refresh()
    End Sub

    Public Sub AddMessage(message As String)
        ' Messages is bound to the UI, so a call from another thread is re-posted to the
        ' dispatcher thread and returns at once. The message is then added later, asynchronously.
        If Not Dispatcher.Thread Is Thread.CurrentThread Then
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, Sub() AddMessage(message))
            Return
        End If
        Messages.Add(message)
    End Sub

    Public Property Status As OutputTypeStatus
        Get
            Return _status
        End Get
        Set(ByVal value As OutputTypeStatus)

            ' The change notice fires only when the value actually changes. Setting the same
            ' status twice does not re-run PrintModeOutputFilePresenter's command update.
            If _status <> value Then
                _status = value
                Me.OnPropertyChanged("Status")
            End If

        End Set
    End Property

    Public Property ValidationMessages As Collections.ObjectModel.ObservableCollection(Of BatchModeItemValidationMessagePresenter)
        Get
            Return _ValidationMessages
        End Get
        Set(value As Collections.ObjectModel.ObservableCollection(Of BatchModeItemValidationMessagePresenter))
            _ValidationMessages = value
        End Set
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        If _parentItem IsNot Nothing Then
            If _parentItem.TableView IsNot Nothing Then
                ' Unregisters with the same key and method as the registration in the constructor.
                ' It runs before _parentItem is cleared below, because the table view is reached
                ' through the parent.
                _parentItem.TableView.UnregisterOutputUpdateDelegate(_presenterId, AddressOf Update)
            End If
        End If

        MyBase.Dispose(disposing)

        ' After disposal ParentItem returns Nothing. Subclasses must therefore do any parent-based
        ' cleanup before calling MyBase.Dispose.
        _parentItem = Nothing
    End Sub

    ''' <summary>
    ''' Each concrete output describes itself as batch steps. Both subclasses here yield exactly one
    ''' step.
    ''' </summary>
    Public MustOverride Function CreateBatchProcessSteps() As IEnumerable(Of BatchProcessStep)

End Class

Public Class PrintModePrinterOutputPresenter
    Inherits PrintModeOutputTypePresenter

    Private _printerInfo As String
    Private _printerName As String

    Public Sub New(parent As TableViewItemPresenter, definition As PrinterOutputSection)
        MyBase.New(parent, definition)
        ' A missing sheet size shows as "?". For example, a printer named "P" with no size gives
        ' PrinterInfo "P (?)".
        Dim size = "?"
        If definition.SheetSize.HasValue Then
            size = definition.SheetSize.Value.ToString()
        End If

        _printerInfo = String.Format("{0} ({1})", definition.PrinterName, size)
        _printerName = definition.PrinterName
    End Sub

    Public ReadOnly Property PrinterInfo As String
        Get
            Return _printerInfo
        End Get

    End Property

    Public ReadOnly Property PrinterName As String
        Get
            Return _printerName
        End Get
    End Property

    Public Overrides Iterator Function CreateBatchProcessSteps() As IEnumerable(Of BatchProcessStep)
        Dim s = CType(Definition, PrinterOutputSection)
        ' Unlike PrinterInfo, the step gets Nothing rather than "?" when no sheet size is set.
        Dim d = If(s.SheetSize.HasValue, s.SheetSize.Value.ToString(), Nothing)
        Yield New PrintDocumentBatchProcessStep() With {
            .PresenterId = PresenterId,
            .DefinitionRef = Definition.Id,
            .PrinterInfo = PrinterInfo,
            .PrinterName = PrinterName,
            .SheetSize = d
        }
    End Function

End Class

''' <summary>
''' Presents a file-producing output. It keeps the target path, checks it through five validation
''' messages, and enables OpenFileCommand only once the output is Complete and the file exists on
''' disk.
''' </summary>
Public Class PrintModeOutputFilePresenter
    Inherits PrintModeOutputTypePresenter

#Region "Fields "

    Private _fileName As String
    ''' <summary>
    ''' This key is fixed at construction. A later FullPath change does not re-register the
    ''' delegate, so Dispose still unregisters with the original key.
    ''' </summary>
    Private _fileNameUpdateKey As String

#End Region

#Region "Construction"

    Public Sub New(parent As TableViewItemPresenter,
                   definition As PrintModeOutputSection,
                   fullPath As String)
        MyBase.New(parent, definition)

        'create commands
        OpenFileCommand = New Library.SimpleCommand(parent.ServiceContainer, AddressOf OpenFile) With {.CanExecute = True}

        Dim selectedProfile = CType(parent.TableView.Mode.Presenter, BatchModePresenter).SelectedProfile
        ' Attaches the five path checks to every file output, in this order.
        ValidationMessages.Add(New TargetDirectoryDoesNotExistFileValidationMessage(parent.TableView.Mode.Presenter, parent, Me))
        ValidationMessages.Add(New EmptyOutputFileFileNameMessage(parent.TableView.Mode.Presenter, parent, Me))
        ValidationMessages.Add(New EmptyOutputDirectoryNameMessage(parent.TableView.Mode.Presenter, parent, Me))
        ValidationMessages.Add(New InvalidOutputFileNameCharactersMessage(parent.TableView.Mode.Presenter, parent, Me))
        ValidationMessages.Add(New InvalidOutputDirectoryNameCharactersMessage(parent.TableView.Mode.Presenter, parent, Me))
        _fullPath = fullPath
        Dim pendingStatus = parent.TableView.GetPendingOutputStatus(PresenterId)
        ' A pending path (Item1) from the table view overrides the fullPath argument.
        If pendingStatus IsNot Nothing Then _fullPath = pendingStatus.Item1

        Dim mode = CType(parent.TableView.Mode.Presenter, BatchModePresenter)
        ' A separator at index 0 or no separator at all keeps the whole path as the file name. For
        ' example, "C:\out\a.pdf" has its last separator at 6 and gives "a.pdf".
        Dim idx = _fullPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
        If (idx > 0) Then
            _fileName = _fullPath.Substring(idx + 1)
        Else
            _fileName = _fullPath
        End If
        _fileNameUpdateKey = _fileName
        ' Registers a second delegate keyed by the bare file name, so that notices sent under that
        ' name reach OnFileNameUpdate.
        parent.TableView.RegisterOutputUpdateDelegate(_fileNameUpdateKey, AddressOf OnFileNameUpdate)

        ' The base constructor has already applied any pending status. An output restored as
        ' Complete can therefore be opened at once if its file exists.
        If Status = OutputTypeStatus.Complete Then
            OpenFileCommand.CanExecute = Exists
        Else

            OpenFileCommand.CanExecute = False
        End If

    End Sub 'New

#End Region

#Region "Properties "

    'base properties
    Public ReadOnly Property FileName As String
        Get
            ' _fileName is cleared when the path changes and recomputed lazily here. With no
            ' separator, idx is -1 and the whole path is returned. Unlike the constructor, a
            ' separator at index 0 is split.
            If _fileName Is Nothing Then
                Dim idx = FullPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
                _fileName = FullPath.Substring(idx + 1, FullPath.Length - idx - 1)
            End If

            Return _fileName
        End Get
    End Property 'FileName

    Public ReadOnly Property DirectoryName As String
        Get
            Dim idx = FullPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar)
            ' A path with no separator has an empty directory part. For example, "C:\out\a.pdf"
            ' gives "C:\out".
            If idx < 0 Then Return String.Empty
            Return FullPath.Substring(0, idx)
        End Get
    End Property 'DirectoryName

    Public Property OpenFileCommand As Library.SimpleCommand

    Private _fullPath As String
    Public Property FullPath As String
        Get
            Return _fullPath
        End Get
        Set(value As String)
            ' Only a real change clears the cached name and raises notices for FileName and
            ' DirectoryName. Status and OpenFileCommand are left as they are.
            If _fullPath <> value Then
                _fullPath = value
                _fileName = Nothing
                OnPropertyChanged("FileName")
                OnPropertyChanged("DirectoryName")
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return FileName
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return FileName
        End Get
    End Property

    Public ReadOnly Property FileExtension As String
        Get
            If String.IsNullOrEmpty(FileName) Then Return String.Empty
            ' Takes everything from the last dot onward, lower-cased. For example, "Part.PDF"
            ' gives ".pdf", and "Part" gives an empty string.
            Dim idx = FileName.LastIndexOf("."c)
            If idx < 0 Then Return String.Empty
            Return FileName.Substring(idx).ToLowerInvariant()
        End Get
    End Property

    Public ReadOnly Property IconName As String
        Get
            ' STEP outputs reuse the parent item's icon key. Every other extension currently maps
            ' to "Drawing".
            If FileExtension = ".step" OrElse FileExtension = ".stp" Then
                Return ParentItem.IconResourceKey
            Else
                Return GetIconNameForExtension(FileExtension)
            End If
        End Get
    End Property

    Private Shared Function GetIconNameForExtension([extension] As String) As String
        Return "Drawing"
    End Function

    Public ReadOnly Property Exists As Boolean
        Get
            ' Rejects paths with invalid characters before calling File.Exists, so a malformed
            ' target simply counts as not existing.
            If IO.Path.GetInvalidPathChars().Any(Function(c) _fullPath.Contains(c)) Then Return False
            Return IO.File.Exists(_fullPath)
        End Get
    End Property

#End Region

    'base methods
    Protected Sub UpdateFile()
        ' Re-checks the disk regardless of Status. This differs from the Status path below.
        If Exists Then
            OpenFileCommand.CanExecute = True
        Else
            OpenFileCommand.CanExecute = False
        End If
    End Sub


    Protected Overrides Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' Only Status changes affect the command. It is enabled only when the status is Complete
        ' and the file is present at that moment.
        If e.PropertyName = "Status" Then
            If Status = OutputTypeStatus.Complete Then
                If Exists Then
                    OpenFileCommand.CanExecute = True
                Else
                    OpenFileCommand.CanExecute = False
                End If
            Else
                OpenFileCommand.CanExecute = False
            End If
        End If
    End Sub

    Public Sub OpenFile()

        ' Runs only through OpenFileCommand, whose CanExecute is kept False until the file exists.
        Process.Start(FullPath)

    End Sub

    ''' <summary>
    ''' Unlike the FullPath setter, this clears the cached _fileName and raises the change notices
    ''' even when the path is unchanged.
    ''' </summary>
    Friend Sub UpdateFileName(newFilePath As String)
        _fullPath = newFilePath
        _fileName = Nothing
        OnPropertyChanged("FileName")
        OnPropertyChanged("DirectoryName")
    End Sub

    ''' <summary>
    ''' The incoming status is ignored. The message goes to both the parent item and this output,
    ''' and then the command is refreshed from the file's current existence.
    ''' </summary>
    Private Sub OnFileNameUpdate(state As OutputTypeStatus?, message As String)
        Dim item = ParentItem
        Dim mode = CType(item.TableView.Mode.Presenter, BatchModePresenter)
        item.AddMessage(New InfoMessage(mode, item, message), True)
        AddMessage(message)
        UpdateFile()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' This must run before MyBase.Dispose, because the base clears the parent, after which
        ' ParentItem would be Nothing and this delegate would stay registered.
        If ParentItem IsNot Nothing AndAlso ParentItem.TableView IsNot Nothing Then
            ParentItem.TableView.UnregisterOutputUpdateDelegate(_fileNameUpdateKey, AddressOf OnFileNameUpdate)
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Picks the step type from the runtime type of Definition, and the first matching branch wins.
    ''' Because this is an iterator, the exception for an unknown type is raised only when the steps
    ''' are enumerated, not when this is called.
    ''' </summary>
    Public Overrides Iterator Function CreateBatchProcessSteps() As IEnumerable(Of BatchProcessStep)
        Dim outputTypeId = Definition.Id
        If TypeOf Definition Is TableExportDocumentOutputSection Then
            Dim o = CType(Definition, TableExportDocumentOutputSection)
            ' Table exports also carry the export's name along with the target path.
            Yield New TableExportBatchProcessStep() With {.PresenterId = PresenterId, .DefinitionRef = outputTypeId, .ExportName = o.Export.Name, .TargetFileName = FullPath}

        ElseIf TypeOf Definition Is PdfOutputSection Then
            Yield New ExportPdfBatchProcessStep() With {.PresenterId = PresenterId, .DefinitionRef = outputTypeId, .TargetFileName = FullPath}

        ElseIf TypeOf Definition Is DwgDxfOutputSectionBase Then
            Yield New ExportDwgDxfBatchProcessStep() With {.PresenterId = PresenterId, .DefinitionRef = outputTypeId, .TargetFileName = FullPath}

        ElseIf TypeOf Definition Is CombinedPdfOutputSection Then
            Yield New CombinePdfFilesBatchProcessStep() With {.PresenterId = PresenterId, .DefinitionRef = outputTypeId, .TargetFileName = FullPath}

        ElseIf TypeOf Definition Is SelectedFileFormatOutputSection Then
            Yield New ExportSelectedFileFormatBatchProcessStep() With {.PresenterId = PresenterId, .DefinitionRef = outputTypeId, .TargetFileName = FullPath}

        ElseIf TypeOf Definition Is XmlDocumentOutputSection Then
            Yield New ExportXmlDocumentBatchProcessStep() With {.PresenterId = PresenterId, .DefinitionRef = outputTypeId, .TargetFileName = FullPath}

        Else
            Throw New InvalidOperationException(String.Format("Unknown output type: {0}", Definition.[GetType]().Name))
        End If


    End Function

End Class

Public Class PrintModePresenter
    Inherits BatchModePresenter

#Region "Presenter Construction"

    Friend Sub New(mode As PrintMode)
        MyBase.New(mode)

    End Sub

#End Region

    ''' <summary>
    ''' Starts at 1. Changing it recomputes the counts on the active grid.
    ''' </summary>
    Private _countMultiplier As Integer = 1

    Public Property CountMultiplier As Integer
        Get
            Return _countMultiplier
        End Get
        Set(value As Integer)
            ' The early return on an equal value avoids recomputing counts for no change.
            If _countMultiplier = value Then Return
            _countMultiplier = value
            ' Counts are updated before the change notice, so bound views read already-updated
            ' counts.
            UpdateCounts()
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("CountMultiplier"))
        End Set
    End Property

    Public Overrides ReadOnly Property ProfileUserInterface As UserInterfaceElementPresenter
        Get
            ' Print mode supplies no profile user interface element.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ShowCountMultiplier As Boolean
        Get
            ' Assumes the selected profile is a PrintProfileSection. The cast throws for any other
            ' profile type.
            Dim profile = CType(SelectedProfile, PrintProfileSection)
            Return profile.ShowCountMultiplier
        End Get
    End Property

#Region "Batch Mode State Components"

    Friend Overrides Function CreateBrowseForModelStatePresenter() As BatchModeStatePresenter
        Return New PrintModeBrowseForDocumentStatePresenter(Me)
    End Function

    Friend Overrides Function CreateInitialStatePresenter() As BatchModeStatePresenter
        ' With no active document, the mode starts in the browse state instead of the initial
        ' state.
        If Mode.ActiveDocument Is Nothing Then
            Return CreateBrowseForModelStatePresenter()
        Else
            Return New PrintModeInitialStatePresenter(Me)
        End If
    End Function

    Friend Overrides Function CreateReadingStatePresenter() As BatchModeStatePresenter
        Return New PrintModeReadingStatePresenter(Me)
    End Function

    Friend Overrides Function CreateProcessStatePresenter() As BatchModeStatePresenter
        Return New PrintModeProcessStatePresenter(Me)
    End Function

    Friend Overrides Function CreateWaitForInputStatePresenter() As BatchModeStatePresenter
        Return New PrintModeWaitForInputStatePresenter(Me)
    End Function

    Protected Overrides Function CreateTableViewPresenter() As TableViewPresenter
        Return New PrintModeTableViewPresenter(Me)
    End Function

    Friend Overrides Function CreateFinalStatePresenter() As BatchModeStatePresenter
        Return New PrintModeFinalStatePresenter(Me)
    End Function

    Friend Overrides Function CreateErrorStatePresenter() As BatchModeStatePresenter
        Return New PrintModeErrorStatePresenter(Me)
    End Function

#End Region

    Private Sub UpdateCounts()
        ' Assumes the active tab's content is a PrintGridPresenter. No cancellation is possible
        ' here.
        CType(TableViewPresenter.ActiveTab.ContentPresenter, PrintGridPresenter).UpdateCounts(CancellationToken.None)
    End Sub

    ''' <summary>
    ''' Order matters: columns are reloaded for the new profile before counts are recomputed. Output
    ''' presenters are regenerated last so they reflect the new profile.
    ''' </summary>
    Protected Overrides Sub OnSelectedProfileChanged()
        MyBase.OnSelectedProfileChanged()
        Dim p = CType(TableViewPresenter.ActiveTab.ContentPresenter, PrintGridPresenter)
        p.ReloadColumns()
        p.UpdateCounts(CancellationToken.None)
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ShowCountMultiplier"))
        UpdateFileOutputPresenters()
    End Sub

    Protected Overrides Sub OnTargetDirectoryChanged()
        MyBase.OnTargetDirectoryChanged()
        ' A new target directory changes every output path, so all output presenters are rebuilt.
        UpdateFileOutputPresenters()
    End Sub

    Protected Overrides Sub UpdateColumns()
        Dim profile = CType(SelectedProfile, PrintProfileSection)
        CType(TableViewPresenter.ActiveTab.ContentPresenter, PrintGridPresenter).DoUpdateColumns(profile)
    End Sub

    Friend Sub UpdateFileOutputPresenters()
        Dim p = CType(TableViewPresenter.ActiveTab.ContentPresenter, PrintGridPresenter)
        ' Walks the tree depth-first and regenerates each item before its children. Entries that
        ' are not ItemItemPresenter are skipped together with everything beneath them.
        Dim updateFileOutput As Action(Of ItemItemPresenter) =
            Sub(item)
                item.GenerateOutputPresenters()
                item.Update()
                For Each ci In item.Children
                    Dim cii = TryCast(ci, ItemItemPresenter)
                    If cii IsNot Nothing Then updateFileOutput(cii)
                Next
            End Sub
        For Each i In p.Items
            Dim ii = TryCast(i, ItemItemPresenter)
            If ii IsNot Nothing Then updateFileOutput(ii)
        Next
    End Sub

    Protected Overrides Function ProcessStepItemsFor(item As TableViewItemPresenter) As IEnumerable(Of Object)
        ' Items that are not ItemItemPresenter yield Nothing instead of an empty sequence.
        Return TryCast(item, ItemItemPresenter)?.AllOutputs
    End Function

End Class

Public Class PrintModeBrowseForDocumentStatePresenter
    Inherits BatchModeBrowseForDocumentStatePresenter

    Friend Sub New(modePresenter As PrintModePresenter)
        MyBase.New(modePresenter)
    End Sub

End Class

Public Class PrintModeInitialStatePresenter
    Inherits BatchModeInitialStatePresenter

    Friend Sub New(modePresenter As PrintModePresenter)
        MyBase.New(modePresenter)
    End Sub

End Class

Public Class PrintModeReadingStatePresenter
    Inherits BatchModeReadingStatePresenter

    Friend Sub New(modePresenter As PrintModePresenter)
        MyBase.New(modePresenter)
    End Sub

    ''' <summary>
    ''' The reading state resumes from the most recent batch export process.
    ''' </summary>
    Public Overrides Function GetLatestBatchProcess() As BatchProcess
        Return BatchExport.GetLatest()
    End Function

End Class

End Namespace
