' Exposes the document manager mode to workflow scripts: selection access, variable lookup, apply
' and cancel, number generation, profile lookups, and progress or note reporting.
' RunWorkflowActivity runs an activity synchronously. For the length of each run, it keeps the
' caller's resource callbacks on top of two stacks, which PushResources and PopResources consult.
' GenerateFileName and GenerateDirectoryName build names from profile definitions element by
' element; they share GetValueOf for element values and recurse up the row's parent chain for
' parent-value elements. Cancellation goes through the token source passed in by the creator.
Imports System.Threading
Imports System.Activities

Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Activities


Namespace SolbeLia.ObveVik.Api
''' <summary>
''' Scripting entry point handed to each workflow as the "ObveVik" argument. It reads variables
''' from the first selected item and builds names and numbers from the current profile.
''' </summary>
Public Class ObveVik
    Implements IVariableSource, INotifier

    ''' <summary>
    ''' TerminateWorkflow cancels this source, and RunWorkflowActivity reads it after the run.
    ''' </summary>
    Private _cancellationToken As CancellationTokenSource
    ''' <summary>
    ''' Holds one entry per active RunWorkflowActivity call, so nested runs see their own callbacks
    ''' and outer runs get theirs back when the inner run finishes.
    ''' </summary>
    Private _pushResourceCallbacks As New Stack(Of Action(Of ResourceStacks))
    Private _popResourceCallbacks As New Stack(Of Action(Of ResourceStacks))
    Private _documentManagerMode As DocumentManagerMode

    Friend Sub New(mode As DocumentManagerMode, token As CancellationTokenSource)
        _cancellationToken = token
        _documentManagerMode = mode
    End Sub

    Public ReadOnly Property CancellationToken As CancellationTokenSource
        Get
            Return _cancellationToken
        End Get
    End Property

    Public Sub TerminateWorkflow()
        _cancellationToken.Cancel()
    End Sub

    Friend Sub PushResources(stacks As ResourceStacks)
        ' Outside any run the stack is empty and the call does nothing; otherwise only the
        ' innermost run's callback is invoked.
        If Not _pushResourceCallbacks.Count > 0 Then Return
        _pushResourceCallbacks.Peek.Invoke(stacks)
    End Sub

    Friend Sub PopResources(stacks As ResourceStacks)
        If Not _popResourceCallbacks.Count > 0 Then Return
        _popResourceCallbacks.Peek.Invoke(stacks)
    End Sub

    Public Sub RunWorkflowActivity(activity As System.Activities.Activity, pushResources As Action(Of ResourceStacks), popResources As Action(Of ResourceStacks), onException As Action(Of Exception), onCompleted As Action)

        Const traceSource As String = "ObveVik Api"
        Dim app As WorkflowApplication
        ' WorkflowApplication binds these entries to workflow in-arguments by name, so the
        ' workflow receives this instance through an argument named ObveVik.
        Dim args As New Dictionary(Of String, Object) From {
            {"ObveVik", Me}
        }

        Trace.WriteLine("Starting to run workflow activity...", traceSource)

        ' The callbacks are pushed before the Try so that the Finally pops exactly these entries,
        ' even when construction or running throws.
        _pushResourceCallbacks.Push(pushResources)
        _popResourceCallbacks.Push(popResources)

        Try
        app = New WorkflowApplication(activity, args)

        ' Replace the default synchronization context (which schedules all work on a different thread)
        ' with our own one to do the entire work on the current thread.
        app.SynchronizationContext = New SychronousSynchronizationContext

        ' Wire-up the completion and exception handlers.

        app.OnUnhandledException = Function(e)
                                       ' Unhandled workflow exceptions go to the caller's handler,
                                       ' and the workflow is then aborted rather than cancelled or
                                       ' terminated.
                                       onException(e.UnhandledException)
                                       Return UnhandledExceptionAction.Abort
                                   End Function

        app.Completed = Sub(e)
                            onCompleted()
                        End Sub

        ' Start and run the workflow.

        app.Run()

        ' Only the trace message depends on cancellation; both paths fall through to the Finally.
        If _cancellationToken.IsCancellationRequested Then
            Trace.WriteLine("Running workflow activity was cancelled.", traceSource)
        Else
            Trace.WriteLine("Finished running workflow activity.", traceSource)
        End If

        Finally
        _pushResourceCallbacks.Pop()
        _popResourceCallbacks.Pop()
        End Try

    End Sub

    Public ReadOnly Property DocumentManagerMode As DocumentManagerMode
        Get
            Return _documentManagerMode
        End Get
    End Property

    Public ReadOnly Property Variable(variableId As String) As VariableProxy
        Get
            ' Uses the mode's SelectedItem, whereas Variables below uses the first entry of
            ' Selections.
            Return Me.DocumentManagerMode.SelectedItem.Variable(variableId)
        End Get
    End Property

    Public ReadOnly Property SelectionCount As Integer
        Get
            Return _documentManagerMode.Selections.Count
        End Get
    End Property

    Public Function Selections() As IEnumerable(Of Item)
        ' ToArray returns a snapshot, so later selection changes do not alter the returned
        ' sequence.
        Return _documentManagerMode.Selections.ToArray
    End Function

    Public ReadOnly Property Variables As IEnumerable(Of VariableProxy) Implements IVariableSource.Variables
        Get
            Dim item = _documentManagerMode.Selections.FirstOrDefault
            ' With no selection, this returns an empty array rather than Nothing.
            If item Is Nothing Then Return New VariableProxy() {}
            Return item.Variables
        End Get
    End Property

    Public Sub ApplyChanges()
        _documentManagerMode.InternalApply()
    End Sub

    Public Sub CancelChanges()
        _documentManagerMode.InternalCancel()
    End Sub

    Public Function CreateRootRow() As BomRow
        Return _documentManagerMode.CreateRootRow
    End Function

    ''' <summary>
    ''' An Async Sub cannot be awaited, so callers continue before the note is persisted and cannot
    ''' observe a failure.
    ''' </summary>
    Public Async Sub Notify(ByVal message As String) Implements INotifier.Notify
        Await _documentManagerMode.Presenter.NoteFactory.PersistAsync(New _
        Note() With {.Message = message, .FunctionName = "Notify", .LineNumber = -1})
    End Sub


    Public Function GetNextNumber(ByVal numberGeneratorRef As String) As String
        ' A fresh generator is created from the profile definition on every call.
        Dim generator = _documentManagerMode.Application.
            Profile.
            Root.
            NumberGenerators.
            GetGenerator(numberGeneratorRef).
            CreateGenerator

        Return generator.
            GetNextNumber
    End Function

    ''' <summary>
    ''' Parent-value elements recurse with the same definition on the row's parent, so a nested
    ''' row's name begins with its ancestors' names. A row with no parent contributes an empty
    ''' string.
    ''' </summary>
    Public Function GenerateDirectoryName(ByVal selection As BomRow, ByVal direcotryNameDefinitionRef As String) As String

        Dim section = _
            _documentManagerMode.
            Application.
            Profile.
            Root.
            DirectoryNames.
            FindChild(Of DirectoryNameDefinitionSection)(direcotryNameDefinitionRef)

        If section Is Nothing Then Return String.Empty

        Dim builder As New Text.StringBuilder
        Dim separators As New Queue(Of String)

        For Each element In section.Elements

            Dim elementValue As String = If(element.GetType Is GetType(FileNameDefinitionSectionBase.ParentValue),
                If(selection.Parent Is Nothing, String.Empty, GenerateDirectoryName(selection.Parent, direcotryNameDefinitionRef)),
                GetValueOf(element, selection, direcotryNameDefinitionRef))

            Select Case element.GetType
                Case GetType(FileNameDefinitionSectionBase.DirectorySeparator)
                    ' A separator is queued only once text exists, so leading separators are
                    ' dropped. Queued separators are written only before a later element, so
                    ' trailing ones are dropped. Unlike GenerateFileName, they are flushed before
                    ' any element, even one with an empty value. Example: separator, A, separator,
                    ' literal B, separator gives A, the platform separator, then B.
                    If builder.Length Then
                        separators.Enqueue(elementValue)
                    End If
                Case Else
                    If separators.Count Then
                        While separators.Count
                            builder.Append(separators.Dequeue)
                        End While
                    End If
                    builder.Append(elementValue)
            End Select

        Next

        Return builder.ToString

    End Function

    ''' <summary>
    ''' Matches on the exact runtime type, so an element type not listed returns an empty string, as
    ''' does a parent value on a row without a parent.
    ''' </summary>
    Private Function GetValueOf(element As FileNameDefinitionSectionBase.DefinitionElement, selection As BomRow, fileNameDefinitionRef As String) As String
        Select Case element.GetType
            Case GetType(FileNameDefinitionSectionBase.ParentValue)
                If selection.Parent IsNot Nothing Then
                    ' Parent values here use the file-name definition and recurse up the parent
                    ' chain.
                    Return GenerateFileName(selection.Parent, fileNameDefinitionRef)
                End If
            Case GetType(FileNameDefinitionSectionBase.OriginalValue)
                ' Drops the directory and extension, e.g. a file name ending in Bracket.prt yields
                ' Bracket.
                Return IO.Path.GetFileNameWithoutExtension(selection.FileName)
            Case GetType(FileNameDefinitionSectionBase.Parameter)
                Return selection.Variable(DirectCast(element, FileNameDefinitionSectionBase.Parameter).ParameterRef).Value
            Case GetType(FileNameDefinitionSectionBase.StringLiteral)
                Return DirectCast(element, FileNameDefinitionSectionBase.StringLiteral).Value
            Case GetType(FileNameDefinitionSectionBase.DirectorySeparator)
                Return IO.Path.DirectorySeparatorChar
            Case GetType(FileNameDefinitionSectionBase.Separator)
                Return DirectCast(element, FileNameDefinitionSectionBase.Separator).Value
        End Select

        Return String.Empty
    End Function

    Public Function GenerateFileName(selection As BomRow, ByVal fileNameDefinitionRef As String) As String

        Dim section = _
            _documentManagerMode.
            Application.
            Profile.
            Root.
            FileNames.
            FindChild(Of FileNameDefinitionSection)(fileNameDefinitionRef)

        If section Is Nothing Then Return String.Empty

        Dim builder As New Text.StringBuilder
        Dim separators As New Queue(Of String)

        For Each element In section.Elements
            Dim elementValue = GetValueOf(element, selection, fileNameDefinitionRef)

            ' Separators are queued only after text exists and written only before a non-empty
            ' value, so leading and trailing separators vanish. Queued separators survive empty
            ' values: A, "-", empty, "_", B gives A-_B.
            Select Case element.GetType
                Case GetType(FileNameDefinitionSectionBase.Separator)
                    If builder.Length Then
                        separators.Enqueue(DirectCast(element, FileNameDefinitionSectionBase.Separator).Value)
                    End If
                Case Else
                    If Not String.IsNullOrEmpty(elementValue) Then
                        While separators.Count
                            builder.Append(separators.Dequeue)
                        End While
                    End If
                    builder.Append(elementValue)
            End Select

        Next

        Return builder.ToString

    End Function

    Public Function CurrentProfilePath() As String
        Return _documentManagerMode.Application.Profile.FullPath
    End Function

    Public Sub ReportProgress(message As String)
        Dim presenter = _documentManagerMode.Presenter
        presenter.ProgressPresenter.Message = message
    End Sub

    ''' <summary>Retrieves an Activity defined in the current Document Manager Mode</summary>
    Public Function GetActivity(activityRef As String) As System.Activities.Activity
        ' Returns Nothing for an unknown reference instead of throwing.
        If Not _documentManagerMode.Activities.ContainsKey(activityRef) Then Return Nothing
        Return _documentManagerMode.Activities(activityRef).Activity
    End Function

    Public Sub ShowExceptionDialog(ex As Exception, activity As System.Activities.Activity)
        ' Wraps the original as the inner exception under a message naming the activity's display
        ' name; activity must not be Nothing.
        Dim edex As New Exception(String.Format("Exception occured when executing activity {0}", activity.DisplayName), ex)
        _documentManagerMode.Application.ShowExceptionDialog(edex, True)
    End Sub

    Public Function GetProfileSection(ref As String) As ProfileSection
        Return _documentManagerMode.Application.Profile.Root.FindChild(ref)
    End Function

    Public ReadOnly Property Dispatcher As Windows.Threading.Dispatcher
        Get
            Return _documentManagerMode.Dispatcher
        End Get
    End Property

    Public Function GetList(ByVal listRef As String, ByVal getListFilter As System.Func(Of Dictionary(Of String, String)), ByVal displayColumnRef As String) As ListItemsProvider

        Dim section = _documentManagerMode.Application.Profile.Root.Lists.FindChild(Of ListSection)(listRef)
        Dim lists = _documentManagerMode.Application.Profile.Root.Lists

        ' An unknown list reference returns Nothing rather than a provider.
        If section Is Nothing Then Return Nothing

        Dim provider = ListItemsProvider.Create(section, lists, getListFilter, displayColumnRef)
        Return provider

    End Function

    Public Property ValueSource As VariableValueSource
End Class
End Namespace
