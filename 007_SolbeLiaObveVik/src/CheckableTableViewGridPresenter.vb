' Extends the table grid presenter with context-menu commands that check or uncheck the selected
' rows together with all their descendants, and adds batch-mode helpers. Before each custom action
' runs, the vault connections its connection steps need are opened. The action is then fanned out
' over its execution context's children on a multi-threaded job engine, and connections are
' flushed afterwards. Project-variable refreshes run on a background task: starting a new one
' cancels and waits for the previous one. Per-item regeneration is routed onto the dispatcher
' thread.
Imports System.Threading
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports System.Threading.Tasks
Imports System.Activities

Namespace SolbeLia.ObveVik
Public MustInherit Class CheckableTableViewGridPresenter
    Inherits TableViewGridPresenter

    Private ReadOnly _checkChildrenCommand As SimpleCommand

    Private ReadOnly _uncheckChildrenCommand As SimpleCommand

    Private _updateCancellationToken As CancellationTokenSource
    Private _updateTask As Global.System.Threading.Tasks.Task

    ''' <summary>
    ''' This constructor leaves both child-check commands unset and adds no context-menu entries;
    ''' only the tab-based constructor creates them.
    ''' </summary>
    Protected Sub New(mode As DocumentManagerMode)
        MyBase.New(mode)
    End Sub

    Protected Sub New(tab As TableViewTabPresenter)
        MyBase.New(tab)
        _checkChildrenCommand = New SimpleCommand(ServiceContainer, AddressOf CheckChildren) With {
            .Header = "Check children",
            .CanExecute = True
        }
        _uncheckChildrenCommand = New SimpleCommand(ServiceContainer, AddressOf UncheckChildren) With {
            .Header = "Uncheck children",
            .CanExecute = True
        }
        ContextMenuCommands.Add(_checkChildrenCommand)
        ContextMenuCommands.Add(_uncheckChildrenCommand)
    End Sub

    Public Overridable ReadOnly Property CheckReferencedItemsAutomatically As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Existing connections are flushed first. The loop below then keeps one section per vault
    ''' name, so a vault used by several steps is opened only once; when a name repeats, the first
    ''' section's login settings are used.
    ''' </summary>
    Friend Sub EnsureOpenConnection(stepDefs As IEnumerable(Of ConnectionActionStepSection))


        'Dispose entities if any were left open
        'We want to start from a clean state
        DisposeConnections()

        Dim vaults = New Dictionary(Of String, EpdmVaultSection)
        For Each stepDef In stepDefs
            If TypeOf stepDef.Connection Is EpdmVaultSection Then
                Dim vaultSettings = DirectCast(stepDef.Connection, EpdmVaultSection)
                If Not vaults.ContainsKey(vaultSettings.VaultName) Then
                    vaults.Add(vaultSettings.VaultName, vaultSettings)
                End If
            End If
        Next

        'Open EPDM vault connections required for the current actions
        If vaults.Count > 0 Then

            Dim vaultService = Mode.Application.GetService(Of Interfaces.Cad.IVaultService)()

            ' A missing or unavailable service stops the method before any vault is opened, after
            ' notifying the user.
            If vaultService Is Nothing Then
                Mode.Application.Presenter.Notifications.Notify("Could not open vault connection. Vault service not found.", Nothing)
                Return
            End If
            If Not vaultService.IsAvailable Then
                Mode.Application.Presenter.Notifications.Notify("Could not open vault connection. Vault service is not available.", Nothing)
                Return
            End If

            For Each vaultName In vaults.Keys

                Dim vaultSection = vaults(vaultName)
                Dim connection = vaultService.GetConnection(vaultName, vaultSection.AutoLogin, vaultSection.User, vaultSection.Password)

                ' A failure on one vault is reported, and the loop continues with the remaining
                ' vaults.
                Try
                    connection.OpenConnection()
                Catch ex As Exception
                    Mode.Application.Presenter.Notifications.Notify("Could not open vault connection: " & ex.Message, Nothing)
                End Try
            Next
        End If
    End Sub

    Friend Sub DisposeConnections()
        Dim vaultService = Mode.Application.GetService(Of Interfaces.Cad.IVaultService)()
        If vaultService IsNot Nothing Then
            vaultService.FlushConnections()
        End If
    End Sub

    ''' <summary>
    ''' For each referenced custom action that has children, this opens its vaults, runs it once per
    ''' child context in parallel, and then flushes connections so the next action starts from a
    ''' clean state. Actions with no children are skipped. Mode must be a BatchMode, or the
    ''' DirectCast below throws.
    ''' </summary>
    Friend Sub RunPreProcessCustomActions(token As CancellationToken, profile As BatchModeProfileSection)

        Dim currentMode As DocumentManagerMode = Mode

        For Each a In profile.ForEachCustomActionReferences.FindChildren(Of CustomActionReferenceSection)(Nothing)
            If        (a.CustomAction IsNot Nothing) AndAlso
               (a.CustomAction.Children.Count() <> 0) Then

                Dim stepDefs = a.CustomAction.FindChildren(Of ConnectionActionStepSection)(Nothing)

                EnsureOpenConnection(stepDefs)

                Using pce = New BatchModeReadingPhaseExecutionContext(DirectCast(currentMode, BatchMode), a)
                    Dim steps = pce.CreateSteps(stepDefs)
                    'Start Link similar routine for each action
                    Dim jobEngine = New AsyncJobEngine() With {.Threads = Environment.ProcessorCount - 1}
                    For Each child In pce.Children()
                        ' Each queued job captures its own context through this per-iteration
                        ' local.
                        Dim ctx = child
                        jobEngine.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(
                                                       Sub(e, t) CustomActionBase.Execute(ctx, steps, token, False), False))
                    Next
                    jobEngine.Run(token)
                    'End link
                End Using

                DisposeConnections()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Checks every selected row and its whole subtree, depth-first. Disabled rows keep their
    ''' state, but their children are still visited and may be checked.
    ''' </summary>
    Private Sub CheckChildren()
        ' Declared before it is assigned, so the lambda can call itself recursively through the
        ' variable.
        Dim tempAction As Action(Of TableViewItemPresenter) = Sub(item)
                                                                  If item.IsEnabled Then
                                                                      item.IsChecked = True
                                                                  End If

                                                                  For Each child In item.Children
                                                                      tempAction.Invoke(child)
                                                                  Next

                                                              End Sub

        For Each item In SelectedItems
            tempAction.Invoke(item)
        Next

    End Sub
    ''' <summary>
    ''' Unlike CheckChildren, this clears every row in each selected subtree regardless of
    ''' IsEnabled.
    ''' </summary>
    Private Sub UncheckChildren()
        Dim tempAction As Action(Of TableViewItemPresenter) = Sub(item)
                                                                  item.IsChecked = False

                                                                  For Each child In item.Children
                                                                      tempAction.Invoke(child)
                                                                  Next

                                                              End Sub

        For Each item In SelectedItems
            tempAction.Invoke(item)
        Next

    End Sub

    ''' <summary>
    ''' Project variables are cached once, then written into each item row's underlying item before
    ''' its file names and outputs are regenerated. Rows that are not ItemItemPresenter are skipped.
    ''' Cancellation is checked only between items, so regeneration already queued on the dispatcher
    ''' still runs.
    ''' </summary>
    Friend Sub UpdateProjectVariables(token As CancellationToken)
        Trace.WriteLine("Updating project variables...")
        DirectCast(Mode, BatchMode).CacheProjectVariables()
        For Each item As TableViewItemPresenter In EnumerateItems()
            If token.IsCancellationRequested Then
                Exit For
            End If
            Dim _item = TryCast(item, ItemItemPresenter)
            If _item Is Nothing Then
                Continue For
            End If

            DirectCast(Mode, BatchMode).WriteProjectVariables(_item.Item)

            ' Regeneration runs on the dispatcher thread: directly when already there, otherwise
            ' queued with BeginInvoke, which returns without waiting for it.
            If Thread.CurrentThread Is Dispatcher.Thread Then
                _item.GenerateFileNames(True)
                _item.GenerateOutputPresenters()
            Else
                Dispatcher.BeginInvoke(
                    Sub()
                        _item.GenerateFileNames(True)
                        _item.GenerateOutputPresenters()
                    End Sub
                )
            End If
        Next
        Trace.WriteLine("Completed updating project variables.")
    End Sub

    ''' <summary>
    ''' A running refresh is cancelled and waited for before a new one starts, so two refreshes
    ''' never write project variables at the same time.
    ''' </summary>
    Friend Overridable Sub NotifyProjectVariablesChanged()
        If _updateTask IsNot Nothing Then
            _updateCancellationToken.Cancel()
            _updateTask.Wait()
        End If

        Trace.WriteLine("Starting to update project variables...")
        Dim tcs = New CancellationTokenSource()
        _updateCancellationToken = tcs
        ' The task is created unstarted so that the cleanup continuation is attached before it can
        ' run.
        _updateTask = New Global.System.Threading.Tasks.Task(
            Sub()
                UpdateProjectVariables(tcs.Token)
            End Sub
        )

        ' Runs on any completion, including cancellation, and releases this refresh's own task and
        ' token source. The fields are cleared only while they still hold them, as a newer refresh
        ' may already have been started.
        _updateTask.ContinueWith(
            Sub(t)
                Interlocked.CompareExchange(_updateTask, Nothing, t)
                Interlocked.CompareExchange(_updateCancellationToken, Nothing, tcs)

                t.Dispose()
                tcs.Dispose()
            End Sub
        )

        _updateTask.Start()
    End Sub

End Class
End Namespace
