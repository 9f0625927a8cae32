' Follows the document that is active in SolidWorks and helps with its Save As. When the document
' raises its Save As notification and a proposed-name delegate is set, a background worker polls
' desktop windows for a dialog whose text matches the document name. When the worker finishes, the
' proposed name is written into that window on the dispatcher thread. After a non-plain save,
' SaveDrawing looks for a drawing next to the original file with the same base name and, if the
' user agrees, saves it under the new name. SaveDrawing relies on _originalFileName, which is set
' when Save As starts, and _newFileName, which is set after the save.
Imports Cw = SolbeLia.Library.Windows
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

<CLSCompliant(False)> Public Class SolidWorksSaveAsWindowListener
    Inherits DependencyObject
    Implements IDisposable
    Implements ISaveAsWindowListener

    Private ReadOnly Property NewLineChar As Char
        Get
            Return Convert.ToChar(10)
        End Get
    End Property

#Region "Constants"
    ''' <summary>
    ''' Class name that candidate dialog windows must have during polling.
    ''' </summary>
    Private Const saveAsWindowClassName As String = "#32770"
#End Region

#Region "Members"
    ''' <summary>
    ''' WithEvents lets the Handles clause below receive active-document changes.
    ''' </summary>
    Private WithEvents _swApp As SldWorks = Nothing

    ''' <summary>
    ''' The Document setter keeps at most one of these three non-null. WithEvents ties the shared
    ''' save handlers to whichever one holds the current document.
    ''' </summary>
    Private WithEvents _part As PartDoc = Nothing
    Private WithEvents _drawing As DrawingDoc = Nothing
    Private WithEvents _assembly As AssemblyDoc = Nothing

    ''' <summary>
    ''' Set by the Document setter and appended by DocumentFileName when the name has no extension.
    ''' </summary>
    Private _extension As String

    ''' <summary>
    ''' How long the worker keeps polling before it gives up.
    ''' </summary>
    Private _timeOutSeconds As Integer = 10
    Private _saveReferencingDrawing As Boolean = True
    Private _originalFileName As String
    Private _newFileName As String
    Private _getProposedFileName As SolbeLia.Interfaces.ISaveAsWindowListener.GetProposedFileNameForDelegate
#End Region

#Region "Contructor"
    Public Sub New(solidWorks As SldWorks)
        If solidWorks Is Nothing Then
            Throw New ArgumentNullException("solidWorks")
        End If

        _swApp = solidWorks
        ' Picks up the document that is already active, so its save events are handled before any
        ' change notification arrives.
        Me.Document = _swApp.ActiveDoc
    End Sub
#End Region

#Region "Methods"
    Private Function _swApp_ActiveModelDocChangeNotify() As Integer Handles _swApp.ActiveModelDocChangeNotify
        ' The setter clears the previous typed field first, so the old document's events are
        ' detached.
        Me.Document = _swApp.ActiveDoc
    End Function

    ''' <summary>
    ''' The delegate is called here only to see whether it proposes a name.
    ''' PutFileNameToSaveAsDialog asks it again later. Each Save As creates a new worker, and
    ''' assigning the WithEvents field moves the handlers to that worker.
    ''' </summary>
    Private Function Document_FileSaveAsNotify2(FileName As String) As Integer Handles _assembly.FileSaveAsNotify2, _drawing.FileSaveAsNotify2, _part.FileSaveAsNotify2
        _originalFileName = FileName

        If _getProposedFileName IsNot Nothing AndAlso _getProposedFileName(Me.DocumentFileName) IsNot Nothing Then
            Me._backgroundWorker = New BackgroundWorker
            Me._backgroundWorker.RunWorkerAsync()
        End If
    End Function

    Private Function Document_FileSavePostNotify(saveType As Integer, fileName As String) As Integer Handles _assembly.FileSavePostNotify, _drawing.FileSavePostNotify, _part.FileSavePostNotify
        _newFileName = fileName

        ' A plain save (swFileSave) never touches the drawing. Other save types go on to
        ' SaveDrawing.
        If _saveReferencingDrawing AndAlso saveType <> CInt(swFileSaveTypes_e.swFileSave) Then
            SaveDrawing()
        End If
    End Function

    ''' <summary>
    ''' Returns False when the name is unchanged, the new file is not a part or assembly, the user
    ''' declines, or the copy fails. Example: C:\A\bracket.SLDPRT saved as C:\B\bracket2.SLDPRT
    ''' looks for C:\A\bracket.SLDDRW and targets C:\B\bracket2.SLDDRW.
    ''' </summary>
    Private Function SaveDrawing() As Boolean
        If _newFileName = _originalFileName Then
            Return False
        End If

        ' If the original file is not on disk, no drawing is searched for.
        If File.Exists(_originalFileName) Then
            Dim extension = Path.GetExtension(_newFileName).ToUpper
            If extension <> ".SLDPRT" And extension <> ".SLDASM" Then
                Return False
            End If

            Trace.WriteLine("Searching for a referencing drawing with the same name...")
            Dim directoryInfo As New IO.DirectoryInfo(Path.GetDirectoryName(_originalFileName))
            ' Only the original file's own folder is searched, without subfolders.
            Dim fileInfos = directoryInfo.GetFiles
            Dim foundDrawings As New List(Of FileInfo)
            For Each fileInfo In fileInfos
                If fileInfo.Extension.ToUpper = ".SLDDRW" Then
                    If Path.GetFileNameWithoutExtension(fileInfo.FullName) = Path.GetFileNameWithoutExtension(_originalFileName) Then
                        foundDrawings.Add(fileInfo)
                    End If
                End If
            Next

            Dim didSave As Boolean = False
            If foundDrawings.Count > 0 Then
                ' When several drawings match, only the first in directory order is used.
                Dim filePath = foundDrawings.First.FullName
                Trace.WriteLine("Found drawing: " + filePath)
                Trace.Indent()
                Const options As Integer = 1 'Silent upgrade
                Dim errors As Integer = 0
                Dim warnings As Integer = 0
                ' Returns the drawing if it is already open in SolidWorks. Otherwise it is
                ' Nothing, and the file-copy branch below runs.
                Dim drawing As ModelDoc2 = _swApp.GetOpenDocument(filePath)
                Dim saveAsFilePath As String = String.Empty
                saveAsFilePath = Path.GetDirectoryName(_newFileName)
                ' Avoids a doubled separator when the folder is a root such as "C:\".
                If saveAsFilePath.EndsWith(Path.DirectorySeparatorChar) = False Then
                    saveAsFilePath += Path.DirectorySeparatorChar
                End If
                saveAsFilePath += Path.GetFileNameWithoutExtension(_newFileName) + ".SLDDRW"
                ' WPF MessageBox that blocks until the user answers Yes or No.
                Dim result = MessageBox.Show("Save referencing drawing " + filePath + " as " + saveAsFilePath + "?", _
                    "Save drawing?", MessageBoxButton.YesNo)
                If result <> MessageBoxResult.Yes Then
                    Return False
                End If
                Trace.WriteLine("Saving " + filePath + " as " + saveAsFilePath)
                If drawing IsNot Nothing Then
                    didSave = drawing.Extension.SaveAs(saveAsFilePath, swSaveAsVersion_e.swSaveAsCurrentVersion, options, Nothing, errors, warnings)
                Else
                    Try
                        ' File.Copy without overwrite throws if the target exists, which ends the
                        ' method with False.
                        File.Copy(filePath, saveAsFilePath)
                    Catch ex As Exception
                        Trace.WriteLine(ex.Message)
                        Trace.WriteLine(ex.StackTrace)
                        Return False
                    End Try
                    ' Points the copied drawing's reference from the original model to the newly
                    ' saved one.
                    didSave = _swApp.ReplaceReferencedDocument(saveAsFilePath, _originalFileName, _newFileName)
                End If
                Return didSave
            End If
        Else

        End If

    End Function
#Region "BackgroundWorker (Async)"
    Private WithEvents _backgroundWorker As BackgroundWorker = Nothing

    ''' <summary>
    ''' Runs on a worker thread. The document name is read once at the start, so a later document
    ''' switch does not change what is matched.
    ''' </summary>
    Private Sub _backgroundWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _backgroundWorker.DoWork
        Trace.WriteLine("Starting to poll for SaveAs dialog...")
        Dim doPoll As Boolean = True
        Dim startDateTime As DateTime = DateTime.Now
        Dim timeOutTimeSpan As TimeSpan = TimeSpan.FromSeconds(_timeOutSeconds)

        Dim documentFileName = Me.DocumentFileName

        While doPoll
            Trace.WriteLine(String.Format("Searching for SaveAs dialog with title {0}", documentFileName))
            Dim desktop As New Cw.Window(False)
            Dim saveAsWindows As Cw.Window() = desktop.GetChildrenByClassName(saveAsWindowClassName)

            ' Each pass rescans every candidate window and its children.
            If saveAsWindows.Count > 0 Then
                For Each window In saveAsWindows
                    Dim windowRef As New Cw.Window(window.Handle, True)
                    For Each child As Cw.Window In windowRef.Children
                        Dim title As String = String.Empty
                        ' Children whose text contains characters invalid in file names are
                        ' skipped. Otherwise the text without its extension must appear in the
                        ' document name: doc "bracket.SLDPRT" and child text "bracket.SLDPRT" give
                        ' title "bracket", which matches.
                        If child.Text.IndexOfAny(Path.GetInvalidFileNameChars) = -1 AndAlso _
                          child.Text.IndexOfAny(Path.GetInvalidFileNameChars) = -1 Then
                            title = Path.GetFileNameWithoutExtension(child.Text)
                            If String.IsNullOrEmpty(title) = False And documentFileName.Contains(title) Then
                                Trace.WriteLine("SaveAs Dialog was found!")
                                Dim fileNameTextBox = child.GetChildByClassName("Edit")
                                ' Prefers an Edit child that already shows the title, and
                                ' otherwise targets the matched child itself.
                                If fileNameTextBox IsNot Nothing AndAlso fileNameTextBox.Text.Contains(title) Then
                                    e.Result = New BackgroundWorkerResult(True, fileNameTextBox)
                                Else
                                    e.Result = New BackgroundWorkerResult(True, child)
                                End If
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            End If

            Dim elapsedTimeSpan = New TimeSpan(DateTime.Now.Ticks - startDateTime.Ticks)
            ' With the default 10 seconds and 100 ms sleeps, this makes about 100 passes. A zero
            ' or negative timeout gives up after the first pass.
            If TimeSpan.FromTicks(DateTime.Now.Ticks - startDateTime.Ticks) >= timeOutTimeSpan Then
                Trace.WriteLine("SaveAs dialog was not found!")
                e.Result = New BackgroundWorkerResult(False, Nothing)
                Exit While
            End If

            Trace.WriteLine("SaveAs dialog not found yet, sleeping...")
            Thread.Sleep(100)
        End While

    End Sub

    Private Sub _backgroundWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _backgroundWorker.RunWorkerCompleted
        Dim result As BackgroundWorkerResult = DirectCast(e.Result, BackgroundWorkerResult)
        ' A missing result or a not-found result leaves the dialog untouched.
        If result IsNot Nothing AndAlso result.WasFound Then
            PutFileNameToSaveAsDialog(result.SaveAsDialog)
        End If
    End Sub

    Private Sub PutFileNameToSaveAsDialog(dialog As SolbeLia.Library.Windows.Window)
        ' Text is set on the thread that owns this DependencyObject, at ContextIdle priority, so
        ' the call re-enters itself through the dispatcher when reached from another thread.
        If Me.Dispatcher.Thread IsNot Thread.CurrentThread Then
            Me.Dispatcher.Invoke(New Action(Of Cw.Window)(AddressOf PutFileNameToSaveAsDialog), DispatcherPriority.ContextIdle, dialog)
        Else
            ' The name is read again here, so it may differ from the one the worker matched.
            Dim fileName = Me.DocumentFileName
            If String.IsNullOrEmpty(fileName) = False AndAlso _getProposedFileName(fileName) IsNot Nothing Then
                dialog.SetTextUsingClipboard(_getProposedFileName(fileName))
            End If
        End If
    End Sub
#End Region

#End Region

#Region "Properites"
    ''' <summary>
    ''' The getter checks part, then drawing, then assembly. Since the setter keeps only one of them
    ''' non-null, this order matters only when none is set.
    ''' </summary>
    Private Property Document As ModelDoc2
        Get
            If _part IsNot Nothing Then
                Return _part
            ElseIf _drawing IsNot Nothing Then
                Return _drawing
            ElseIf _assembly IsNot Nothing Then
                Return _assembly
            Else
                Return Nothing
            End If
        End Get
        Set(value As ModelDoc2)
            _part = Nothing
            _assembly = Nothing
            _drawing = Nothing

            If value IsNot Nothing Then
                ' Maps the integer from the document's GetType: 1 is a part, 2 an assembly, 3 a
                ' drawing. Any other value stores no document and clears the extension.
                Select Case value.GetType

                    Case 1
                        _part = value
                        _extension = ".SLDPRT"
                    Case 3
                        _drawing = value
                        _extension = ".SLDDRW"
                    Case 2
                        _assembly = value
                        _extension = ".SLDASM"
                    Case Else
                        _extension = String.Empty
                End Select
            End If
        End Set
    End Property

    Private ReadOnly Property FileExtension As String
        Get
            Return _extension
        End Get
    End Property

    ''' <summary>
    ''' Uses the saved path without folder or extension, or the title for an unsaved document, then
    ''' adds the type extension if none is present. Example: "C:\A\bracket.SLDPRT" becomes
    ''' "bracket.SLDPRT", and an unsaved "Part1" becomes "Part1.SLDPRT". With no document, only the
    ''' last stored extension is returned.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String
        Get
            Dim fileName As String = String.Empty
            If Me.Document IsNot Nothing Then
                fileName = Me.Document.GetPathName
                If String.IsNullOrEmpty(fileName) Then
                    fileName = Me.Document.GetTitle
                Else
                    fileName = Path.GetFileNameWithoutExtension(fileName)
                End If
            End If
            If String.IsNullOrEmpty(Path.GetExtension(fileName)) Then
                fileName += _extension
            End If
            Return fileName
        End Get
    End Property
#End Region

#Region "ISaveWindowListener Implementation"
    ''' <summary>
    ''' Not validated. It is read when the worker starts polling.
    ''' </summary>
    Public Property TimeOutSeconds As Integer
        Get
            Return _timeOutSeconds
        End Get
        Set(value As Integer)
            _timeOutSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' When False, FileSavePostNotify never calls SaveDrawing.
    ''' </summary>
    Public Property SaveReferencingDrawing As Boolean
        Get
            Return _saveReferencingDrawing
        End Get
        Set(value As Boolean)
            _saveReferencingDrawing = value
        End Set
    End Property


    Public ReadOnly Property OriginalFileName As String
        Get
            Return _originalFileName
        End Get
    End Property

    Public ReadOnly Property NewFileName As String
        Get
            Return _newFileName
        End Get
    End Property

    Public Property GetProposedFileNameDelegate As SolbeLia.Interfaces.ISaveAsWindowListener.GetProposedFileNameForDelegate Implements SolbeLia.Interfaces.ISaveAsWindowListener.GetProposedFileNameDelegate
        Get
            Return _getProposedFileName
        End Get
        Set(value As SolbeLia.Interfaces.ISaveAsWindowListener.GetProposedFileNameForDelegate)
            _getProposedFileName = value
        End Set
    End Property

#End Region

#Region "IDisposer"
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Clearing Document detaches the document event handlers, and clearing _swApp detaches the
        ' application handler. Later calls do nothing more.
        If Not Me.disposedValue Then
            If disposing Then
                Me.GetProposedFileNameDelegate = Nothing
                Me.Document = Nothing
                Me._swApp = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Classes"
    ''' <summary>
    ''' Carries the worker's outcome to RunWorkerCompleted: whether a matching window was found, and
    ''' which window to fill.
    ''' </summary>
    Friend Class BackgroundWorkerResult
        Friend Sub New(wasFound As Boolean, saveAsDialog As Cw.Window)
            _wasFound = wasFound
            _saveAsDialog = saveAsDialog
        End Sub

        Private _wasFound As Boolean
        Friend ReadOnly Property WasFound As Boolean
            Get
                Return _wasFound
            End Get
        End Property

        Private _saveAsDialog As SolbeLia.Library.Windows.Window
        Friend ReadOnly Property SaveAsDialog As SolbeLia.Library.Windows.Window
            Get
                Return _saveAsDialog
            End Get
        End Property

    End Class

#End Region

End Class
