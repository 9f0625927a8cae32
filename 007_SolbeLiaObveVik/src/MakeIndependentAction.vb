' Makes selected assembly components independent: each selection's model is copied under a
' generated file name, its matching drawing is copied and repointed to the new model, and the
' assembly components are then swapped for the copies. Execute first checks the active assembly
' and the selection, then runs the pre-save steps. It saves the copies through SaveDocuments,
' which returns one ModelData per written file, and runs the post-save steps in a second execution
' context built from those results. ReplaceComponents then uses the collected ModelData to
' reselect and replace components. SaveAsModeExecutionContext is a separate execution context that
' exposes one item built from a single document.
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Custom action configured by MakeIndependentActionSection, whose settings choose the target
    ''' folder source, multi-selection handling, the save dialog and the extra steps.
    ''' </summary>
    Public Class MakeIndependentAction
        Inherits TypedCustomAction(Of MakeIndependentActionSection)

        Sub New(ByVal section As CustomActionReferenceSectionBase)
            MyBase.New(section)
        End Sub

        ''' <summary>
        ''' Reports a failure three ways: the main window is brought forward if there is one, the
        ''' error is submitted to the application, and the message is shown as a notification. Used
        ''' for every user-facing error in this class.
        ''' </summary>
        Private Sub NotifyError(ByVal context As CustomActionExecutionContext, ByVal message As String)
            If context.Application.MainUserInterface IsNot Nothing Then context.Application.MainUserInterface.Activate()
            context.Application.SubmitError(Me, message)
            context.Application.Presenter.Notifications.Notify(message, Nothing)
        End Sub

        ''' <summary>
        ''' Same three-step reporting as NotifyError, but submitted as information; used for each
        ''' successful component replacement.
        ''' </summary>
        Private Sub NotifyInfo(ByVal context As CustomActionExecutionContext, ByVal message As String)
            If context.Application.MainUserInterface IsNot Nothing Then context.Application.MainUserInterface.Activate()
            context.Application.SubmitInfo(Me, message)
            context.Application.Presenter.Notifications.Notify(message, Nothing)
        End Sub

        ''' <summary>
        ''' Runs the whole action in a fixed order: pre-save steps, copying models and drawings,
        ''' post-save steps and document save, then component replacement. Each failed precondition
        ''' reports once and returns before anything is written.
        ''' </summary>
        Public Overrides Sub Execute(ByVal context As CustomActionExecutionContext, ByVal token As CancellationToken)
            If context.Mode.ActiveDocument Is Nothing Then
                NotifyError(context, "No active document.")
                Return
            End If
            If context.Mode.ActiveDocument.DocumentType <> DocumentType.Assembly Then
                NotifyError(context, "Failed to run make independent activity: no active document.")
                Return
            End If
            ' Snapshot of the selection, so the pre-save context, the grouping below and the file
            ' naming all work on the same items.
            Dim selections = context.Selections.ToArray
            If selections.Count = 0 Then
                NotifyError(context, "Failed to run make independent activity: no selections.")
                Return
            End If
            Dim allSteps = Me.Steps.ToArray
            Dim stepsToPreSave = (From s In allSteps Where (TypeOf s.Section Is ConnectionDocumentActionStepSection) OrElse (TypeOf s.Section Is CopyVariableValueActionStepSection AndAlso Not CType(s.Section, CopyVariableValueActionStepSection).RunAsPostProcessStep)).Select(Function(s) If(TypeOf s.Section Is CopyVariableValueActionStepSection, New StoreVariableValueCustomActionStep(CType(s.Section, CopyVariableValueActionStepSection)), s))
            If stepsToPreSave.Count > 0 Then
                ' The pre-save context gets the selections but no model data, because no copies
                ' exist yet.
                Using subContext As New MakeIndependentExecutioncontext(context, selections, Nothing)
                    CustomActionBase.Execute(subContext, stepsToPreSave, token, False)
                End Using
            End If

            Dim selectionData As New List(Of ModelData)
            ' Picks which folder the copies go into; SaveDocuments can still change it through a
            ' relative path or the save dialog.
            Select Case Section.TargetDirectorySource
                Case MakeIndependentTargetDirectorySource.ParentItemDirectory
                    ' Selections are grouped by their parent's folder, so each folder gets its own
                    ' SaveDocuments call. Example: two items whose parents share one folder and
                    ' one item under another give two groups; without multi-selection only the
                    ' first group is processed.
                    For Each groupedItem In selections.GroupBy(Function(i) IO.Path.GetDirectoryName(i.Parent.BomRow.FullPath))
                        selectionData.AddRange(Me.SaveDocuments(context, groupedItem.Key, groupedItem))
                        If Not Section.EnableMultiSelection Then Exit For
                    Next
                Case MakeIndependentTargetDirectorySource.ItemDirectory
                    ' Same as the parent case, but grouped by the folder of the selected item's
                    ' own file.
                    For Each groupedItem In selections.GroupBy(Function(i) IO.Path.GetDirectoryName(i.BomRow.FullPath))
                        selectionData.AddRange(Me.SaveDocuments(context, groupedItem.Key, groupedItem))
                        If Not Section.EnableMultiSelection Then Exit For
                    Next
                Case MakeIndependentTargetDirectorySource.ParentDrawingDirectory
                    ' All selections go into a single call with the active assembly's folder, so
                    ' no grouping and no early exit happen at this level.
                    Dim directoryName As String = IO.Path.GetDirectoryName(context.Mode.ActiveDocument.FullPath)
                    selectionData.AddRange(Me.SaveDocuments(context, directoryName, selections))
            End Select
            Dim selectionNames = (From i In selections Select i.BomRow.FileName)
            ' Lets pending UI messages run between writing the copies and running the post-save
            ' steps.
            ApplicationBase.DoEvents()

            ' The post-save context gets no raw selections, only the ModelData of the written
            ' copies; LoadSelections and SaveNewDrawingNumbers run before any post-save step.
            Using subContext As New MakeIndependentExecutioncontext(context, Nothing, selectionData)
                subContext.LoadSelections()
                subContext.SaveNewDrawingNumbers()
                If allSteps.Count > 0 Then
                    ' Connection steps are left out here because they already ran before saving;
                    ' pre-save copy-variable steps come back as restore steps, while post-process
                    ' copy-variable steps and all other steps run unchanged.
                    Dim stepsToPostSave = (From s In allSteps Where Not TypeOf s.Section Is ConnectionDocumentActionStepSection).Select(Function(s) If(TypeOf s.Section Is CopyVariableValueActionStepSection AndAlso Not (CType(s.Section, CopyVariableValueActionStepSection).RunAsPostProcessStep), New RestoreVariableValueCustomActionStep(CType(s.Section, CopyVariableValueActionStepSection)), s))
                    CustomActionBase.Execute(subContext, stepsToPostSave, token, True)
                End If
                ' Documents are saved after the post-save steps, so changes those steps make are
                ' included in the save.
                subContext.SaveDocuments()
            End Using

            ApplicationBase.DoEvents()
            ' Replacement runs only after the post-save context is disposed, and it uses the same
            ' ModelData list that context was given.
            Me.ReplaceComponents(context, selectionData)
        End Sub

        ''' <summary>
        ''' One entry per file written by SaveDocuments. Model copies carry the selections to
        ''' replace; drawing copies leave SelectionInfos unset and have an empty configuration name.
        ''' </summary>
        Public Structure ModelData

            ''' <summary>
            ''' The corresponding selections for the new model data
            ''' </summary>
            Public Property SelectionInfos As IEnumerable(Of ISelectionInfo)
            ''' <summary>
            ''' Full path of the written copy, passed to ReplaceComponents as the replacement file.
            ''' </summary>
            Public Property FileInfo As IO.FileInfo
            ''' <summary>
            ''' Configuration of the original selected item, used when the component is replaced.
            ''' </summary>
            Public Property ConfigurationName As String
            ''' <summary>
            ''' Variables to SET on drawings, after the new model is created
            ''' </summary>
            Public Property Variables As Dictionary(Of String, Object)

        End Structure

        ''' <summary>
        ''' For each ModelData that has selections, those components are reselected in the active
        ''' assembly and replaced by the new file. Entries without SelectionInfos, which are the
        ''' drawing copies, are skipped. Each replacement reports its own success or failure, and a
        ''' failure does not stop the remaining entries.
        ''' </summary>
        Private Sub ReplaceComponents(ByVal context As CustomActionExecutionContext, ByVal selections As IEnumerable(Of ModelData))
            ' A component selection manager on the active assembly; it is enabled before any
            ' selection is added.
            Dim selectionManager = context.Mode.ActiveDocument.Document.CreateSelectionManager(SelectionType.Component)

            selectionManager.IsEnabled = True

            Dim doc = context.Mode.ActiveDocument.Document
            For Each selection In selections
                If selection.SelectionInfos IsNot Nothing Then
                    ' The previous entry's selection is cleared, so each ReplaceComponents call
                    ' acts only on the components grouped with this copy.
                    selectionManager.ClearSelections()
                    For Each currentSelection In selection.SelectionInfos
                        If currentSelection IsNot Nothing Then selectionManager.Selections.Add(currentSelection)
                    Next
                    ' Selections are reapplied and the UI pumped before replacing, so the document
                    ' sees the current selection when ReplaceComponents runs.
                    selectionManager.ReApplyAllSelections()
                    ApplicationBase.DoEvents()
                    ' The boolean result decides only which message is shown.
                    If doc.ReplaceComponents(selection.FileInfo.FullName, selection.ConfigurationName, False, True) Then
                        NotifyInfo(context, "Components replaced successfully to " & selection.FileInfo.Name)
                    Else
                        NotifyError(context, "Replacing component failed.")
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies each group of items to the target folder and returns one ModelData per written
        ''' file: the model copy first, then its drawing copy if a source drawing exists. Files
        ''' whose generated name is empty or has no extension are reported and skipped. Whether
        ''' processing stops after the first group depends on the dialog and multi-selection
        ''' settings checked at the end of the loop.
        ''' </summary>
        Private Function SaveDocuments(context As CustomActionExecutionContext, targetDirectoryName As String, children As IEnumerable(Of Item)) As IEnumerable(Of ModelData)
            ' Deferred access to the current mode, handed to every DocumentReference made here.
            Dim modeProvider = Function() context.Mode
            Dim selectionData As New List(Of ModelData)

            ' The file-system document context reads the copies from disk, and the drawing
            ' extension is used to locate each model's drawing.
            Dim configurationContext As IDocumentContextService = context.Application.GetService(Of IDocumentContextService)()
            Dim drawingContext = configurationContext.GetContext(DocumentContextType.FileSystem)
            Dim drawingExtension As String = configurationContext.GetFileExtension(DocumentType.Drawing)

            Dim groupedItems As IEnumerable(Of IGrouping(Of String, Item))
            Dim overrideFileNameSections = Me.Section.FindChildren(Of OverrideFileNameSection)(Nothing)
            If Me.Section.MultiSelectionMode = MakeIndependentMultiSelectionMode.UniqueOnSelection Then

                ' A new GUID per item puts every item in its own group, so each selection gets its
                ' own copy even when several share a source file.
                groupedItems = children.GroupBy(Function(i) Guid.NewGuid.ToString)

            Else

                ' Items sharing a source file name share one copy, and all their SelectionInfos go
                ' into one ModelData, so one ReplaceComponents call swaps them together.
                groupedItems = children.GroupBy(Function(i) i.BomRow.FileName)

            End If
            For Each groupedItem In groupedItems
                Dim firstItem As Item = groupedItem.First
                ' The name is generated from the first item of the group only, with the section's
                ' override file name settings applied.
                Dim nameResult As FileNameResult = context.Mode.GenerateFileName(firstItem, True, False, Nothing, Nothing, Nothing, Nothing, overrideFileNameSections)
                If String.IsNullOrEmpty(nameResult.FileName) Then
                    Dim errorMessage As String = String.Format("Generated new filename for {0} is empty.", firstItem.BomRow.FileName)
                    NotifyError(context, errorMessage)
                    Continue For
                ElseIf String.IsNullOrEmpty(IO.Path.GetExtension(nameResult.FileName)) Then
                    Dim errorMessage As String = String.Format("Generated new filename for {0} does not have extension: {1}.", firstItem.BomRow.FileName, nameResult.FileName)
                    NotifyError(context, errorMessage)
                    Continue For
                End If
                Dim relativePath As String = context.Mode.GenerateDirectoryName(firstItem, Nothing, overrideFileNameSections)
                Dim currentDirectoryName As String = IO.Path.GetDirectoryName(firstItem.Parent.BomRow.FullPath)
                ' When the dialog is confirmed, the chosen name and folder replace the generated
                ' ones. Because the targetDirectoryName parameter itself is reassigned, later
                ' groups start from the folder chosen here.
                If Section.ShowSaveAsDialog Then
                    Using dialog As New Windows.Forms.SaveFileDialog
                        dialog.AddExtension = True
                        ' A filter is set only for part and assembly extensions; any other
                        ' extension leaves the dialog without a filter.
                        Select Case IO.Path.GetExtension(nameResult.FileName).ToLower
                            Case ".sldprt"
                                dialog.Filter = "SolidWorks Part Files (*.sldprt)|*.sldprt"
                            Case ".sldasm"
                                dialog.Filter = "SolidWorks Assembly Files (*.sldasm)|*.sldasm"
                        End Select
                        dialog.InitialDirectory = targetDirectoryName
                        dialog.FileName = nameResult.FileName
                        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                            nameResult.FileName = IO.Path.GetFileName(dialog.FileName)
                            targetDirectoryName = IO.Path.GetDirectoryName(dialog.FileName)
                        Else
                            NotifyError(context, "User cancelled, no components were replaced.")
                            ' On cancel, ModelData already collected for earlier groups is
                            ' returned and their components are still replaced.
                            Return selectionData
                        End If
                    End Using
                End If

                Dim destinationDirectory As String
                ' Example: target folder Work with relative path Parts gives Work\Parts; a rooted
                ' relative path is used as it stands, and an empty one keeps the target folder.
                If String.IsNullOrEmpty(relativePath) Then
                    destinationDirectory = targetDirectoryName
                Else

                    If IO.Path.IsPathRooted(relativePath) Then
                        destinationDirectory = relativePath
                    Else
                        destinationDirectory = IO.Path.Combine(targetDirectoryName, relativePath)
                    End If

                End If

                ' The original model path, used below to find its drawing and as the reference to
                ' replace inside the drawing copy.
                Dim destinationPath As String = firstItem.BomRow.FullPath
                Dim copyDestinationPath As String = IO.Path.Combine(destinationDirectory, nameResult.FileName)

                'Quick save as only with model -> big optimization
                Using currentItemDocumentReader = firstItem.BomRow.ReferencedDocument.Document.SaveAsCopy(copyDestinationPath)
                    currentItemDocumentReader.Dispose()
                End Using
                ' Everything after the copy depends on the file having actually been written; if
                ' it was not, nothing is added for this group.
                If IO.File.Exists(copyDestinationPath) Then
                    Dim currentConfigurationName As String = firstItem.BomRow.ReferencedConfiguration.ConfigurationName
                    Using reader = drawingContext.CreateDocumentReader(copyDestinationPath)
                        Using modelDoc = reader.Read(True)
                            modelDoc.OpenConnection(False)
                            ' The copy is read back with the original item's configuration, so
                            ' variables are written into the matching configuration.
                            Dim modeRef As New DocumentReference(modeProvider, modelDoc, currentConfigurationName)
                            Try
                                modeRef.Read(Nothing, False)
                                ' The row's resolver returns the same copied document for any file
                                ' name, with only the configuration varying.
                                Dim modelBomRow As New BomRow(context.Mode, modeRef, Function(fileName As String, configurationName As String) New DocumentReference(modeProvider, modelDoc, configurationName))
                                Try
                                    Dim modelSelectionData As New ModelData() With {
                                        .FileInfo = New IO.FileInfo(copyDestinationPath),
                                        .ConfigurationName = firstItem.ReferencedConfiguration.ConfigurationName,
                                        .Variables = nameResult.VariableValues,
                                        .SelectionInfos = (From d In groupedItem Select d.SelectionInfo).ToArray
                                    }
                                    ' Only generated variables that already exist on the copied
                                    ' model are set; the others are ignored here but stay in
                                    ' Variables.
                                    For Each pair In nameResult.VariableValues
                                        If modelBomRow.HasVariable(pair.Key) Then
                                            modelBomRow.Variable(pair.Key).Value = pair.Value
                                        End If
                                    Next
                                    selectionData.Add(modelSelectionData)
                                    ' Changes are applied to the row before the document is saved,
                                    ' so the new values are written to disk.
                                    modelBomRow.ApplyChanges()
                                    modeRef.Document.Save()

                                    Dim sourceDocumentExtension As String = IO.Path.GetExtension(destinationPath)
                                    ' The drawing is expected beside the source model with the
                                    ' same base name and the drawing extension; if it is not
                                    ' there, only the model copy is produced.
                                    Dim sourceDrawingPath As String = IO.Path.ChangeExtension(destinationPath, drawingExtension)
                                    'Quick save as only with drawing
                                    If IO.File.Exists(sourceDrawingPath) Then
                                        Using drawingReader = drawingContext.CreateDocumentReader(sourceDrawingPath)
                                            Using drawingDoc = drawingReader.Read(True)

                                                drawingDoc.OpenConnection(True)
                                                Dim drawingRef As New DocumentReference(modeProvider, drawingDoc, String.Empty)
                                                Try
                                                    drawingRef.Read(Nothing, False)
                                                    ' The drawing row is built with the copied model's
                                                    ' row as its parent, so its name is generated from
                                                    ' the drawing row rather than the original item.
                                                    Dim drawingBomRow As New BomRow(modelBomRow, drawingRef, 1, False, False, False, False, String.Empty)
                                                    Try
                                                        ' nameResult is replaced here, so the drawing's
                                                        ' ModelData carries the drawing's variables, while
                                                        ' the model entry has already captured its own.
                                                        nameResult = context.Mode.GenerateFileName(drawingBomRow, True, False, Nothing, Nothing, Nothing, Nothing, overrideFileNameSections)
                                                        If String.IsNullOrEmpty(nameResult.FileName) Then
                                                            Dim errorMessage = String.Format("Generated new filename for {0} is empty.", drawingBomRow.FileName)
                                                            NotifyError(context, errorMessage)
                                                            ' Continue For moves on to the next group; the
                                                            ' enclosing Finally blocks and Using statements
                                                            ' dispose the drawing and model objects first, and
                                                            ' the model entry already added stays in the result.
                                                            Continue For
                                                        ElseIf String.IsNullOrEmpty(IO.Path.GetExtension(nameResult.FileName)) Then
                                                            Dim errorMessage = String.Format("Generated new filename for {0} does not have extension: {1}.", drawingBomRow.FileName, nameResult.FileName)
                                                            NotifyError(context, errorMessage)
                                                            Continue For
                                                        End If

                                                        Dim copyDrawingDestinationPath As String = IO.Path.Combine(destinationDirectory, nameResult.FileName)

                                                        Using drawingCopyDocumentReader = drawingRef.Document.SaveAsCopy(copyDrawingDestinationPath)
                                                            If IO.File.Exists(copyDrawingDestinationPath) Then
                                                                Using copyDrawingDocument = drawingCopyDocumentReader.Read(CancellationToken.None)

                                                                    copyDrawingDocument.OpenConnection(False)
                                                                    Try
                                                                        ' The drawing copy is repointed from the original
                                                                        ' model to its copy; a COM failure is reported, but
                                                                        ' the drawing is still saved and listed.
                                                                        copyDrawingDocument.ReplaceReferencedDocument(destinationPath, copyDestinationPath)
                                                                    Catch ex As Runtime.InteropServices.COMException
                                                                        Dim errorMessage As String = String.Format("Failed to replace references in {0}.", copyDrawingDestinationPath)
                                                                        NotifyError(context, errorMessage)
                                                                    End Try
                                                                    copyDrawingDocument.Save()
                                                                    copyDrawingDocument.Close()

                                                                    ' No SelectionInfos are set, so ReplaceComponents
                                                                    ' skips this entry.
                                                                    Dim drawingSelectionData As New ModelData() With {
                                                                        .FileInfo = New IO.FileInfo(copyDrawingDestinationPath),
                                                                        .ConfigurationName = String.Empty,
                                                                        .Variables = nameResult.VariableValues
                                                                    }
                                                                    selectionData.Add(drawingSelectionData)
                                                                End Using
                                                            End If
                                                        End Using
                                                    Finally
                                                        drawingBomRow.Dispose()
                                                    End Try
                                                Finally
                                                    drawingRef.Dispose()
                                                End Try
                                            End Using
                                        End Using
                                    End If
                                Finally
                                    modelBomRow.Dispose()
                                End Try
                            Finally
                                modeRef.Dispose()
                            End Try
                        End Using
                    End Using
                End If

                ' After each group: with the dialog shown, processing stops only when
                ' multi-selection is on and every selection is unique, otherwise the dialog
                ' appears again for the next group. Without the dialog, processing continues only
                ' when multi-selection is on.
                If Section.ShowSaveAsDialog Then
                    If Section.EnableMultiSelection And (Section.MultiSelectionMode = MakeIndependentMultiSelectionMode.UniqueOnSelection) Then
                        Return selectionData
                    Else
                        'continue showing the dialog
                    End If
                Else
                    If Section.EnableMultiSelection Then
                        'continue
                    Else
                        Return selectionData
                    End If
                End If
            Next

            Return selectionData
        End Function

    End Class

    ''' <summary>
    ''' Execution context over a single document, with the mode and application taken from the given
    ''' SaveAsMode.
    ''' </summary>
    Public Class SaveAsModeExecutionContext
        Inherits CustomActionExecutionContext

        Private _document As IDocument
        Private _mode As SaveAsMode
        Private _docRef As DocumentReference

        ''' <summary>
        ''' The item may be Nothing, in which case Selections builds one from the document on first
        ''' access.
        ''' </summary>
        Friend Sub New(ByVal mode As SaveAsMode, selectionItem As Item, ByVal document As IDocument)
            _mode = mode
            _item = selectionItem
            _document = document
        End Sub

        Public Overrides ReadOnly Property Mode As DocumentManagerMode
            Get
                Return _mode
            End Get
        End Property

        Public Overrides ReadOnly Property Application As Application
            Get
                Return _mode.Application
            End Get
        End Property

        ''' <summary>
        ''' Always returns exactly one item. When none was supplied, a reference, row and item are
        ''' built from the document once, kept for later calls, and released in Dispose.
        ''' </summary>
        Public Overrides ReadOnly Property Selections As IEnumerable(Of Item)
            Get
                If _item Is Nothing Then

                    _docRef = New DocumentReference(Function() Me.Mode, _document, String.Empty)
                    _bomRow = New BomRow(Me.Mode, _docRef, Nothing)
                    _item = New Item(Nothing, _bomRow.Key, _bomRow, Nothing, Nothing, Nothing)
                End If
                Return {_item}
            End Get
        End Property

        ''' <summary>
        ''' The base context is disposed first, then the objects built in Selections, then the mode
        ''' is cleared; a supplied item is only dropped, not disposed, because _bomRow is set only
        ''' when Selections built the item.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            ' The item and row made in Selections are released before the reference they were built on.
            If _bomRow IsNot Nothing Then
                _item.Dispose()
                _bomRow.Dispose()
                _bomRow = Nothing
            End If
            If _docRef IsNot Nothing Then
                _docRef.Dispose()
                _docRef = Nothing
            End If
            If _item IsNot Nothing Then
                _item = Nothing
            End If
            _mode = Nothing
        End Sub
    End Class
End Namespace
