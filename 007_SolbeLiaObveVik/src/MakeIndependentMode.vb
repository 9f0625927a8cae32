' Makes selected assembly components independent: each selected component's referenced file is
' saved as a copy under a generated name. A drawing found beside the source file is copied too and
' pointed at the new copy, and the components in the active assembly are then replaced with the
' new files. RunTasks queues PerformMakeIndependent, which runs the pre-process custom action
' steps, saves copies through SaveDocuments and collects ModelData records. The rest runs once on
' the next host idle callback: post-process steps, saving, ReplaceComponents, then a return to
' home mode. NotifyInfo and NotifyError report each stage to the application and as rows in the
' presenter's batch-process list.
Imports System.Activities
Imports System.ComponentModel
Imports System.IO
Imports System.Reactive.Concurrency
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Designers
Imports System.Reactive.Linq
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml

Namespace SolbeLia.ObveVik
<Mode(GetType(MakeIndependentModeSection))>
Public Class MakeIndependentMode
    Inherits DocumentManagerMode

    ''' <summary>
    ''' Configuration for this run; set only by Activate(parameters) and read throughout the
    ''' make-independent flow.
    ''' </summary>
    Private _modeSection As MakeIndependentModeSection
    ''' <summary>
    ''' Handle of the one-shot idle callback registered at the end of PerformMakeIndependent; the
    ''' callback disposes and clears it as its first action.
    ''' </summary>
    Private _idleCallback As IDisposable
    ''' <summary>
    ''' Renamed-entity feeds gathered by HandleDocumentContextFeed in arrival order.
    ''' </summary>
    Private _renameFeedsToProcess As Queue(Of EntityRenamedFeed) = New Queue(Of EntityRenamedFeed)
    ''' <summary>
    ''' Execution context shared by the pre-process steps, SaveDocuments, the post-process steps and
    ''' ReplaceComponents; created per run and disposed in Terminate.
    ''' </summary>
    Private _rootContext As ApplicationExecutionContext

    Public Sub New(application As IApplication)
        MyBase.New(application)
    End Sub

    Public Overrides ReadOnly Property ModeSection As ModeSection
        Get
            Return _modeSection
        End Get
    End Property

    ''' <summary>
    ''' Expects the mode section as the first parameter; it is removed from the front and only the
    ''' remaining parameters, in their original order, go to the base class. An empty array makes
    ''' Dequeue throw.
    ''' </summary>
    Public Overrides Sub Activate(parameters As Object())
        Dim p As Queue(Of Object) = New Queue(Of Object)(parameters)

        _modeSection = p.Dequeue()
        MyBase.Activate(p.ToArray)
    End Sub

    Public Overrides Sub Activate()
        MyBase.Activate()

        ' The presenter must be a MakeIndependentModePresenter because NotifyInfo and NotifyError
        ' cast Presenter to that type to reach its batch-process list.
        Me.Presenter = New MakeIndependentModePresenter(Me)
    End Sub

    Public Overrides Sub RunTasks()
        MyBase.RunTasks()

        ' The work is queued rather than run inline, and the task queue supplies the
        ' CancellationToken it receives.
        Application.EnqueueTask(AddressOf PerformMakeIndependent, "Perform Make Idependent", Nothing, Nothing, False, False)
    End Sub

    ''' <summary>
    ''' Base handling runs first; renamed-entity feeds are additionally kept in
    ''' _renameFeedsToProcess.
    ''' </summary>
    Protected Overrides Sub HandleDocumentContextFeed(feed As IDocumentContextFeed)
        MyBase.HandleDocumentContextFeed(feed)

        ' Collect renamed feeds.
        If TypeOf feed Is EntityRenamedFeed Then
            Dim renameFeed As EntityRenamedFeed = feed
            _renameFeedsToProcess.Enqueue(renameFeed)
        End If
    End Sub


    ''' <summary>
    ''' Validates the active document and selection, runs pre-process steps, saves copies per
    ''' directory group and schedules the replacement work for idle time. Each failed check reports
    ''' an error and returns before any context is created.
    ''' </summary>
    Private Sub PerformMakeIndependent(ByVal token As CancellationToken)
        Dim p As MakeIndependentModePresenter = Presenter
        UpdateActiveDocument(token)

        If ActiveDocument Is Nothing Then
            NotifyError("No active document.")
            Return
        End If

        If Not ActiveDocument.DocumentType = DocumentType.Assembly Then
            NotifyError("Failed to run make independent: no active document.")
            Return
        End If

        ' With nothing selected, the active document's components are selected, so the run then
        ' covers all of them; a selection that contains the root item is rejected below.
        If Selections.Count = 0 Then SelectActiveDocumentComponents()
        Dim children As Item() = Selections.ToArray

        ' Or evaluates both operands; with an empty array Any is simply False, so the emptiness
        ' test alone decides.
        If children.Count() = 0 Or children.Where(Function(s) s.IsRoot).Any Then
            NotifyError("Failed to run make independent: no selections.")
            Return
        End If

        Dim changedModels As List(Of ModelData) = New List(Of ModelData)

        ' Created before the pre-context so the same root context reaches SaveDocuments and the
        ' idle-time post context.
        _rootContext = New ApplicationExecutionContext(Me)

        ' Pre-process phase: for each custom action referenced under OnApply, the steps run here
        ' except variable steps flagged RunAsPostProcessStep.
        Using preContext As MakeIndependentPreExecutioncontext = New MakeIndependentPreExecutioncontext(_rootContext, children, Nothing)
            For Each scriptSection As CustomActionReferenceSection In _modeSection.OnApply.FindChildren(Of CustomActionReferenceSection)(Nothing)
                ' Count() in an If is a numeric-to-Boolean conversion, so any non-zero child count
                ' passes.
                If scriptSection.CustomAction IsNot Nothing AndAlso scriptSection.CustomAction.Children.Count() Then
                    Dim subSteps = scriptSection.CustomAction.FindChildren(Of CustomActionStepSection)(Nothing).Where(Function(s)
                                                                                                                          Return If(TypeOf s Is VariableActionStepSection,
                                                                                                                                     Not CType(s, VariableActionStepSection).RunAsPostProcessStep,
                                                                                                                                     True)
                                                                                                                      End Function)

                    If subSteps.Count Then
                        Dim subCustomActionSteps = preContext.CreateSteps(subSteps)

                        If subCustomActionSteps.Count Then
                            Using customContext As MakeIndependentPreExecutioncontext = New MakeIndependentPreExecutioncontext(preContext, scriptSection)
                                ' applyChanges is False, so the steps run without ApplyChanges
                                ' being called on the context's selections.
                                CustomActionBase.Execute(customContext, subCustomActionSteps, token, False)
                            End Using
                        End If
                    End If
                End If
            Next
        End Using

        ' Picks the default folder for new files. Selection groups by the folder of each item's
        ' parent file, Component by the folder of the item's own file, and ActiveDocument puts all
        ' items in one group under the assembly's folder. Example: items in C:\A\x.sldprt and
        ' C:\B\y.sldprt under Component give two groups, C:\A and C:\B.
        Select Case _modeSection.TargetDirectorySource
            Case MakeIndependentTargetDirectorySource.Selection
                Dim groups = children.GroupBy(Function(i) Path.GetDirectoryName(i.Parent.BomRow.FullPath))

                For Each group In groups
                    changedModels.AddRange(SaveDocuments(_rootContext, group.Key, group))

                    ' Without multi-selection only the first directory group is saved; the rest of
                    ' the selection is not processed.
                    If Not _modeSection.EnableMultiSelection Then
                        Exit For
                    End If
                Next
            Case MakeIndependentTargetDirectorySource.Component
                Dim groups = children.GroupBy(Function(i) Path.GetDirectoryName(i.BomRow.FullPath))

                For Each group In groups
                    changedModels.AddRange(SaveDocuments(_rootContext, group.Key, group))

                    If Not _modeSection.EnableMultiSelection Then
                        Exit For
                    End If
                Next
            Case MakeIndependentTargetDirectorySource.ActiveDocument
                Dim targetDir As String = Path.GetDirectoryName(ActiveDocument.FullPath)
                changedModels.AddRange(SaveDocuments(_rootContext, targetDir, children))
        End Select

        ' The remaining work runs on the host's next idle callback, after SaveDocuments has
        ' returned; changedModels, children and token are captured by the lambda.
        _idleCallback = Application.Host.SetIdleCallback(
            Sub()
                ' Disposing the handle first makes the callback run only once.
                _idleCallback.Dispose()
                _idleCallback = Nothing

                Dim name = (From i In children Select i.BomRow.FileName)

                ' Lets pending UI messages process before the post context loads selections.
                ApplicationBase.DoEvents()

                ' Post-process phase over the models saved above: selections are loaded and new
                ' drawing numbers saved before any step runs.
                Using postContext As MakeIndependentPostExecutionContext = New MakeIndependentPostExecutionContext(_rootContext, Nothing, changedModels)
                    postContext.LoadSelections()
                    postContext.SaveNewDrawingNumbers()

                    ' Same OnApply actions as the pre phase, but here every step except
                    ' connection-document steps runs, including variable steps flagged
                    ' RunAsPostProcessStep.
                    For Each postScriptSection As CustomActionReferenceSection In _modeSection.OnApply.FindChildren(Of CustomActionReferenceSection)(Nothing)
                        If postScriptSection.CustomAction IsNot Nothing AndAlso
                                postScriptSection.CustomAction.Children.Count() Then
                            Dim subSteps = postScriptSection.CustomAction.FindChildren(Of CustomActionStepSection)(Nothing).
                                Where(Function(s) Not TypeOf (s) Is ConnectionDocumentActionStepSection)

                            If subSteps.Count() Then
                                Dim subCustomActionSteps = postContext.CreateSteps(subSteps)

                                If subCustomActionSteps.Count > 0 Then
                                    Using customContext As MakeIndependentPreExecutioncontext = New MakeIndependentPreExecutioncontext(postContext, postScriptSection)
                                        ' Calls the Shared Execute below with applyChanges False.
                                        Execute(customContext, subCustomActionSteps, token, False)
                                    End Using
                                End If
                            End If
                        End If
                    Next

                    ' Runs after all post steps and before ReplaceComponents swaps the components
                    ' in the assembly.
                    postContext.SaveDocuments()
                End Using

                ApplicationBase.DoEvents()

                ' Only models that carry SelectionInfos cause a replacement; drawing entries pass
                ' through without effect.
                ReplaceComponents(_rootContext, changedModels)

                ' Queued as a separate task rather than called directly from inside the idle
                ' callback.
                Application.EnqueueTask(Sub() Application.ActivateHomeMode(), "Return to home mode", Nothing, Nothing, False, False)
            End Sub)
    End Sub

    ''' <summary>
    ''' Disposes the run's root context after base termination; does nothing extra when no run has
    ''' created a context.
    ''' </summary>
    Public Overrides Sub Terminate()
        MyBase.Terminate()

        If _rootContext IsNot Nothing Then
            _rootContext.Dispose()
            _rootContext = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs the steps in sequence order against one context, passing the token to each. When
    ''' applyChanges is True, each selection of the context then gets ApplyChanges after all steps
    ''' have run. Both call sites here pass False.
    ''' </summary>
    Public Shared Sub Execute(context As CustomActionExecutionContext,
                              steps As IEnumerable(Of CustomActionStep),
                              token As CancellationToken,
                              applyChanges As Boolean)
        For Each step1 In steps
            step1.Execute(context, token)
        Next

        If applyChanges Then
            For Each selection In context.Selections
                selection.ApplyChanges()
            Next
        End If
    End Sub


    ''' <summary>
    ''' Record of one file produced by SaveDocuments. SelectionInfos holds the assembly selections
    ''' of every component to be swapped to FileInfo; it is Nothing for copied drawings, which
    ''' ReplaceComponents therefore skips. Variables holds the values used to generate the file
    ''' name.
    ''' </summary>
    Public Structure ModelData
        Public Property FileInfo As FileInfo
        Public Property ConfigurationName As String
        Public Property SelectionInfos As IEnumerable(Of ISelectionInfo)
        Public Property Variables As Dictionary(Of String, Object)
    End Structure


    ''' <summary>
    ''' For each model, rebuilds the component selection in the active assembly from its stored
    ''' SelectionInfos and replaces those components with the new file and configuration. A failed
    ''' replacement is reported and the loop goes on with the next model.
    ''' </summary>
    Private Sub ReplaceComponents(context As CustomActionExecutionContext, selections As IEnumerable(Of ModelData))
        Dim SelectionManager As ISelectionManager = context.Mode.ActiveDocument.Document.CreateSelectionManager(SelectionType.Component)
        SelectionManager.IsEnabled = True
        Dim asm As IDocument = context.Mode.ActiveDocument.Document

        For Each selection As ModelData In selections
            If selection.SelectionInfos IsNot Nothing Then
                ' Create the Selected Path to the item to be replaced
                SelectionManager.ClearSelections()

                ' Null entries are skipped when building the selection.
                For Each info As ISelectionInfo In selection.SelectionInfos
                    If info IsNot Nothing Then
                        SelectionManager.Selections.Add(info)
                    End If
                Next

                ' Applies the collected selections to the document before the replace call, which
                ' takes no selection argument and works on the current selection.
                SelectionManager.ReApplyAllSelections()

                ApplicationBase.DoEvents()

                NotifyInfo($"Replacing {selection.SelectionInfos.Count()} components to {selection.FileInfo.Name}")

                If asm.ReplaceComponents(selection.FileInfo.FullName, selection.ConfigurationName, False, True) Then
                    NotifyInfo("Components replaced successfully.")
                Else
                    NotifyError("Replacing component failed.")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reports a message as information to the application and as a Completed row in the
    ''' batch-process list. The main UI is activated first, and DoEvents afterwards lets the new row
    ''' show while the long work continues.
    ''' </summary>
    Private Sub NotifyInfo(ByVal message As String)
        ' Requires Presenter to have been set by Activate(); otherwise p is Nothing and adding the
        ' row fails.
        Dim p As MakeIndependentModePresenter = Presenter

        If Application.MainUserInterface IsNot Nothing Then
            Application.MainUserInterface.Activate()
        End If

        Application.SubmitInfo(Me, message)
        ' Write message in batch process
        Dim itm As BatchProcessStepPresenter = New BatchProcessStepPresenter(p.BatchProcessPresenter, New DummyBatchProcessStep With {
                                                                                                                    .Message = message})
        itm.Status = BatchProcessStepStatus.Completed

        p.BatchProcessPresenter.Items.Add(itm)
        ApplicationBase.DoEvents()
    End Sub

    ''' <summary>
    ''' Same as NotifyInfo but submits an error and marks the row Failed.
    ''' </summary>
    Private Sub NotifyError(ByVal message As String)

        Dim p As MakeIndependentModePresenter = Presenter

        If Application.MainUserInterface IsNot Nothing Then
            Application.MainUserInterface.Activate()
        End If

        Application.SubmitError(Me, message)
        ' Write message in batch process
        Dim itm As BatchProcessStepPresenter = New BatchProcessStepPresenter(p.BatchProcessPresenter, New DummyBatchProcessStep With {
                                                                                                                    .Message = message})
        itm.Status = BatchProcessStepStatus.Failed

        p.BatchProcessPresenter.Items.Add(itm)
        ApplicationBase.DoEvents()
    End Sub


    ''' <summary>
    ''' Saves a copy of each distinct component file in children into the resolved target folder,
    ''' copies its drawing when one sits beside the source file, and returns a ModelData per file
    ''' written. Groups that fail a check are reported and skipped; a cancelled save dialog returns
    ''' what was saved so far.
    ''' </summary>
    Private Function SaveDocuments(context As CustomActionExecutionContext,
                                   targetDirectoryName As String,
                                   children As IEnumerable(Of Item)) As IEnumerable(Of ModelData)
        Dim getMode = Function() context.Mode
        Dim changedModels As List(Of ModelData) = New List(Of ModelData)

        Dim svc As IDocumentContextService = context.Application.GetService(Of IDocumentContextService)()
        Dim assemblyContext As IDocumentContext = svc.GetContext(DocumentContextType.FileSystem)

        ' Holds the drawing file extension, used to look for a drawing beside each source file.
        Dim assemblyExtension = svc.GetFileExtension(DocumentType.Drawing)

        Dim groups As IEnumerable(Of IGrouping(Of String, Item))
        ' File-name override sections from the mode section, passed to every name and directory
        ' generation call below.
        Dim [overrides] = _modeSection.FindChildren(Of OverrideFileNameSection)(Nothing)

        ' TreatAsNew keys every item by a fresh GUID, so each item becomes its own group and its
        ' own new file. Otherwise items sharing a file name form one group: one copy is saved and
        ' all their selections are replaced by it. Example: three instances of Bracket.sldprt
        ' yield one group of three by default, three groups of one under TreatAsNew.
        If _modeSection.MultiSelectionMode = MakeIndependentMultiSelectionMode.TreatAsNew Then
            groups = children.GroupBy(Function(i) Guid.NewGuid.ToString)
        Else
            groups = children.GroupBy(Function(i) i.BomRow.FileName)
        End If

        For Each group In groups
            ' The first item stands for the whole group when naming, locating and copying the
            ' file.
            Dim item As Item = group.First()
            Dim newFileName = context.Mode.GenerateFileName(item, True, False, Nothing, Nothing, Nothing, Nothing, [overrides])
            ' A name generation failure is reported and only this group is skipped.
            If String.IsNullOrEmpty(newFileName.FileName) Then
                Dim msg As String = $"Generated new filename for {item.BomRow.FileName} is empty."
                NotifyError(msg)

                Continue For
            End If

            ' The extension also selects the save dialog filter below.
            If String.IsNullOrEmpty(Path.GetExtension(newFileName.FileName)) Then
                Dim msg As String = $"Generated new filename for {item.BomRow.FileName} does not have extension: {newFileName.FileName}."
                NotifyError(msg)

                Continue For
            End If

            NotifyInfo($"Saving {item.BomRow.FileName} as {newFileName.FileName}")

            Dim directoryName As String = context.Mode.GenerateDirectoryName(item, Nothing, [overrides])
            Dim sourceDirectoryName As String = Path.GetDirectoryName(item.Parent.BomRow.FullPath)

            ' Lets the user change the file name and folder. The chosen folder replaces
            ' targetDirectoryName for this group and every later group in this call.
            If _modeSection.ShowSaveAsDialog Then
                Using saveFileDialog As SaveFileDialog = New SaveFileDialog With {
                            .AddExtension = True
                        }

                    ' Only part and assembly extensions get a filter; other extensions leave the
                    ' dialog without one.
                    Select Case Path.GetExtension(newFileName.FileName).ToLower
                        Case ".sldprt"
                            saveFileDialog.Filter = "SolidWorks Part Files (*.sldprt)|*.sldprt"
                        Case ".sldasm"
                            saveFileDialog.Filter = "SolidWorks Assembly Files (*.sldasm)|*.sldasm"
                    End Select

                    saveFileDialog.InitialDirectory = targetDirectoryName
                    saveFileDialog.FileName = newFileName.FileName

                    If saveFileDialog.ShowDialog() = DialogResult.OK Then
                        newFileName.FileName = Path.GetFileName(saveFileDialog.FileName)
                        targetDirectoryName = Path.GetDirectoryName(saveFileDialog.FileName)
                    Else
                        NotifyError("User cancelled, no components were replaced.")

                        ' Returns at once; groups not yet processed are neither saved nor
                        ' reported.
                        Return changedModels
                    End If
                End Using

            End If

            Dim newDirectoryName As String

            ' A rooted generated directory is used as is, a relative one is placed under the
            ' target folder, and an empty one means the target folder itself. Example: target
            ' C:\Proj with directory Parts gives C:\Proj\Parts.
            If String.IsNullOrEmpty(directoryName) Then
                newDirectoryName = targetDirectoryName
            ElseIf Path.IsPathRooted(directoryName) Then
                newDirectoryName = directoryName
            Else
                newDirectoryName = Path.Combine(targetDirectoryName, directoryName)
            End If

            Dim sourceFileName As String = item.BomRow.FullPath
            Dim targetPath As String = Path.Combine(newDirectoryName, newFileName.FileName)

            ' An existing file is never overwritten; the group is skipped with an error.
            If File.Exists(targetPath) Then
                Dim msg As String = $"Failed to save file: file {Path.GetFileName(newFileName.FileName)} already exists."
                NotifyError(msg)

                Continue For
            End If

            ' Writes the component's referenced document to targetPath and works on the returned
            ' document from here on.
            Dim assemblyDocument As IDocument = item.BomRow.ReferencedDocument.Document.SaveAsCopy(targetPath)

            If assemblyDocument IsNot Nothing Then
                assemblyDocument.Read(CancellationToken.None)
            End If

            ' Further processing happens only when the copy exists on disk; otherwise nothing is
            ' added to changedModels for this group.
            If File.Exists(targetPath) Then
                Dim configurationName As String = item.BomRow.ReferencedConfiguration.ConfigurationName

                Using assemblyDocument
                    assemblyDocument.OpenConnection(False)
                    assemblyDocument.UpdateActiveConfiguration()

                    ' Configuration fallback: when the copy lacks the original configuration and
                    ' that configuration was named after the old file, a configuration named after
                    ' the new file is used if it exists. Example: Bracket.sldprt with
                    ' configuration Bracket saved as Bracket-01.sldprt switches to Bracket-01 when
                    ' present; otherwise the original name is kept.
                    If Not assemblyDocument.Configurations.Keys.Contains(configurationName) Then
                        If Path.GetFileNameWithoutExtension(item.BomRow.FileName) = configurationName Then
                            Dim newConfigurationName As String = Path.GetFileNameWithoutExtension(assemblyDocument.FileName)

                            If assemblyDocument.Configurations.Keys.Contains(newConfigurationName) Then
                                configurationName = newConfigurationName
                            End If
                        End If
                    End If

                    Try
                        Using assemblyReference As DocumentReference = New DocumentReference(getMode, assemblyDocument, configurationName)
                            assemblyReference.Read(Nothing, False)

                            ' The resolver lambda returns references into the same copied document
                            ' for any configuration name.
                            Using assemblyRow As BomRow = New BomRow(context.Mode, assemblyReference, Function(fn, cn) New DocumentReference(getMode, assemblyDocument, cn))
                                ' SelectionInfos gathers every item of the group, so all its
                                ' instances are replaced by this one file.
                                Dim newModelData As New ModelData With {
                                    .FileInfo = New FileInfo(targetPath),
                                    .ConfigurationName = configurationName,
                                    .Variables = newFileName.VariableValues,
                                    .SelectionInfos = (From d In group Select d.SelectionInfo).ToArray
                                }

                                ' Only variables the row defines are written, each converted to
                                ' String.
                                For Each variable As KeyValuePair(Of String, Object) In newFileName.VariableValues
                                    If assemblyRow.HasVariable(variable.Key) Then
                                        assemblyRow.Variable(variable.Key).Value = CType(variable.Value, String)
                                    End If
                                Next

                                changedModels.Add(newModelData)
                                ' Applies the variable values set above to the copied document's
                                ' row.
                                assemblyRow.ApplyChanges()

                                Dim sourcePartExtension = Path.GetExtension(sourceFileName)
                                ' A drawing is expected beside the source file with the same base
                                ' name: C:\A\Bracket.sldprt looks for C:\A\Bracket with the
                                ' drawing extension.
                                Dim sourceAssemblyName = Path.ChangeExtension(sourceFileName, assemblyExtension)

                                If File.Exists(sourceAssemblyName) Then
                                    Using newAssembly As IDocument = assemblyContext.GetDocument(sourceAssemblyName)
                                        newAssembly.Read(CancellationToken.None)
                                        newAssembly.OpenConnection(True)

                                        Using newAssemblyReference As DocumentReference = New DocumentReference(getMode, newAssembly, String.Empty)
                                            newAssemblyReference.Read(Nothing, False)

                                            ' The drawing row is built under assemblyRow and named
                                            ' with the same overrides as the part.
                                            Using newAssemblyBomRow As BomRow = New BomRow(assemblyRow, newAssemblyReference, 1, False, False, False, False, String.Empty)
                                                newFileName = context.Mode.GenerateFileName(newAssemblyBomRow, True, False, Nothing, Nothing, Nothing, Nothing, [overrides])
                                                If String.IsNullOrEmpty(newFileName.FileName) Then
                                                    Dim msg As String = $"Generated new filename for {newAssemblyBomRow.FileName} is empty."
                                                    NotifyError(msg)

                                                    ' Continue For moves on to the next group of the
                                                    ' outer loop after the enclosing Using blocks and
                                                    ' the Finally save have run; it also bypasses the
                                                    ' multi-selection checks at the end of the loop.
                                                    Continue For
                                                End If

                                                If String.IsNullOrEmpty(Path.GetExtension(newFileName.FileName)) Then
                                                    Dim msg As String = $"Generated new filename for {newAssemblyBomRow.FileName} does not have extension: {newFileName.FileName}."
                                                    NotifyError(msg)

                                                    Continue For
                                                End If

                                                ' The drawing copy goes into the same folder as the
                                                ' part copy.
                                                Dim newAssemblyTargetPath As String = Path.Combine(newDirectoryName, newFileName.FileName)

                                                Using newAssemblyWithoutParent As IDocument = newAssemblyReference.Document.SaveAsCopy(newAssemblyTargetPath)
                                                    If File.Exists(newAssemblyTargetPath) Then
                                                        newAssemblyWithoutParent.Read(CancellationToken.None)
                                                        newAssemblyWithoutParent.OpenConnection(False)

                                                        Try
                                                            ' Points the copied drawing from the source part to
                                                            ' the new part; a COM failure is reported but the
                                                            ' drawing is still saved and recorded.
                                                            newAssemblyWithoutParent.ReplaceReferencedDocument(sourceFileName, targetPath)
                                                        Catch ex As COMException
                                                            Dim msg1 As String = $"Failed to replace references in {newAssemblyTargetPath}."
                                                            NotifyError(msg1)
                                                        End Try

                                                        newAssemblyWithoutParent.Save()
                                                        newAssemblyWithoutParent.Close()

                                                        ' No SelectionInfos, so ReplaceComponents leaves
                                                        ' this entry alone; it still reaches the
                                                        ' post-process context.
                                                        Dim newModelData2 As New ModelData With {
                                                                    .FileInfo = New FileInfo(newAssemblyTargetPath),
                                                                    .ConfigurationName = String.Empty,
                                                                    .Variables = newFileName.VariableValues
                                                                }
                                                        changedModels.Add(newModelData2)
                                                    End If
                                                End Using

                                            End Using
                                        End Using
                                    End Using
                                End If
                            End Using

                        End Using
                    Finally
                        ' Runs whether or not the reference or drawing work threw, so the copied
                        ' part is saved and its connection closed.
                        assemblyDocument.Save()
                        assemblyDocument.CloseConnection()
                    End Try
                End Using

            End If

            If _modeSection.ShowSaveAsDialog Then
                ' With the dialog shown, the loop continues to the next group only when
                ' multi-selection is on. Otherwise it stops after the first group.
                If _modeSection.EnableMultiSelection Then
                    Continue For
                End If

                Exit For
            End If

            ' Without the dialog, too, only the first group is processed unless multi-selection is
            ' enabled.
            If Not _modeSection.EnableMultiSelection Then
                Exit For
            End If
        Next

        ' Holds each part copy followed by its drawing copy, in group order.
        Return changedModels
    End Function
End Class
End Namespace
