' Builds the context used before a make-independent run. It takes a set of model files and turns
' them lazily into selection items: opening each document, creating a reference to it, and
' wrapping that reference in a BOM row and an item. It limits the steps that can run here to
' connection steps and copy-variable steps that are not post-process steps. Later calls write
' variable values into the items, apply the changes and save the documents. Dispose then releases
' the items it owns, the BOM rows, the references and the opened documents.
Imports System.Reactive
Imports SolbeLia.Interfaces.Cad
Imports System.Collections.Generic
Imports SolbeLia.ObveVik
Imports SolbeLia.Library.Xml
Imports System.IO
Namespace SolbeLia.ObveVik
Public Class MakeIndependentPreExecutioncontext
    Inherits CustomActionExecutionContext
    Private _mode As DocumentManagerMode
    Private _files As IEnumerable(Of MakeIndependentMode.ModelData)
    Private _refs As New List(Of DocumentReference)
    Private _documents As New Dictionary(Of String, IDocument)
    Private _docRefs As IEnumerable(Of DocumentReference)
    Private _disposeSelections As Boolean
    Friend Sub New(ByVal parent As CustomActionExecutionContext, selectionItems As IEnumerable(Of Item), files As IEnumerable(Of MakeIndependentMode.ModelData))
        MyBase.New(parent)
        Me._selections = selectionItems
        Me._files = files
        Me._mode = parent.Mode
        ' Only selections this context loads itself are disposed. When items are passed in, they
        ' belong to the caller and Dispose leaves them alone.
        Me._disposeSelections = selectionItems Is Nothing
    End Sub
    Friend Sub New(ByVal parent As CustomActionExecutionContext, ByVal ref As CustomActionReferenceSection)
        MyBase.New(parent, ref)
        Me._mode = parent.Mode
        ' _disposeSelections stays False here, so the parent's items are never disposed by this
        ' context.
        Me._selections = parent.Selections
    End Sub
    Public Overrides ReadOnly Property Mode() As DocumentManagerMode
        Get
            Return Me._mode
        End Get
    End Property
    Public Overrides ReadOnly Property Selections() As IEnumerable(Of Item)
        Get
            If Me._selections Is Nothing Then
                Me.LoadSelections()
            End If
            Return Me._selections
        End Get
    End Property
    Friend Sub LoadSelections()
        ' This query is lazy; it is evaluated in the ToArray call below, and files that do not
        ' exist are skipped.
        Dim cfd = (From t In Me._files Where t.FileInfo.Exists)
        Dim getMode = Function() Me._mode
        Dim context = Me._mode.DocumentContextService.GetContext(DocumentContextType.FileSystem)
        Dim docRefFunction As Func(Of String, String, DocumentReference) =
            Function(fullPath, configurationName)


                Dim dName As String = Path.GetFileName(fullPath)
                Dim doc As IDocument = Nothing
                ' The cache is keyed by file name alone. For example, two paths that both end in
                ' part1.dat resolve to whichever document was opened first.
                If _documents.ContainsKey(dName) Then
                    doc = _documents.Item(dName)

                Else
                    doc = context.GetDocument(fullPath)
                    doc.Read(System.Threading.CancellationToken.None)
                    doc.OpenConnection(False)
                    _documents.Add(dName, doc)
                End If
                ' This runs on every call, including cache hits.
                doc.UpdateActiveConfiguration()
                Dim [ref] As New DocumentReference(getMode, doc, configurationName)
                ' Every reference this function creates, including any requested through a BomRow,
                ' is tracked here so Dispose can release it.
                Me._refs.Add([ref])
                Return [ref]
            End Function
        Me._docRefs = (From t In cfd Select docRefFunction.Invoke(t.FileInfo.FullName, t.ConfigurationName)).ToArray
        Me._bomrows = (From t In Me._docRefs Select New BomRow(Me.Mode, t, docRefFunction)).ToArray
        Me._selections = (From br In Me._bomrows Select New Item(Nothing, br.Key, br)).ToArray
    End Sub

    Friend Overrides Function CreateSteps(stepDefinitions As IEnumerable(Of CustomActionStepSection)) As IEnumerable(Of CustomActionStep)
        Dim allowedSteps() As Type = {GetType(Global.SolbeLia.ObveVik.ConnectionActionStepSection), GetType(Global.SolbeLia.ObveVik.CopyVariableValueActionStepSection)}
        Dim connectionSteps = (From s In stepDefinitions Where TypeOf s Is ConnectionActionStepSection)
        ' Copy-variable steps marked RunAsPostProcessStep are left out. Connection steps always
        ' come first, whatever the order of the definitions.
        Dim variableSteps = (From s In stepDefinitions Where TypeOf s Is CopyVariableValueActionStepSection AndAlso Not CType(s, CopyVariableValueActionStepSection).RunAsPostProcessStep)
        ' Variable steps are wrapped directly as StoreVariableValueCustomActionStep instead of
        ' going through the step factory.
        Dim result = CustomActionStep.Create(connectionSteps).Concat(variableSteps.Select(Function(s) New StoreVariableValueCustomActionStep(CType(s, CopyVariableValueActionStepSection))))

        Return result
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        Me._mode = Nothing
        If Me._selections IsNot Nothing Then
            If Me._disposeSelections Then
                For Each selectedItem In Me._selections
                    selectedItem.Dispose()
                Next
            End If
            Me._selections = Nothing
        End If

        If Me._bomrows IsNot Nothing Then
            For Each br In Me._bomrows
                br.Dispose()
            Next
            Me._bomrows = Nothing
        End If
        Me._docRefs = Nothing
        ' References are released before the documents they point to are closed and disposed.
        For Each r In Me._refs
            r.Dispose()
        Next
        For Each d In Me._documents
            d.Value.CloseConnection()
            d.Value.Dispose()
        Next

        Me._documents.Clear()
    End Sub
    Friend Sub DiscardTemporaryData()
        ' This reads _bomrows directly, so selections must have been loaded first.
        For Each br In Me._bomrows
            br.CancelCanges()
        Next
    End Sub
    Friend Sub SaveDocuments()
        ' The pass applies changes to every matching item before any document is saved. An item
        ' matches when its BOM row's file name equals the model file's name, and only the first
        ' match is used.
        For Each modelFile In Me._files
            Dim mFile = modelFile
            Dim foundItem = Me._selections.Where(Function(i) i.BomRow.FileName = mFile.FileInfo.Name).FirstOrDefault
            If foundItem IsNot Nothing Then
                foundItem.ApplyChanges()
            End If
        Next
        Me.Application.Presenter.DoEvents()

        For Each f In Me._files
            Dim ff = f
            Dim foundItem = Me._selections.Where(Function(i) i.BomRow.FileName = ff.FileInfo.Name).FirstOrDefault
            If foundItem IsNot Nothing Then
                Dim doc = foundItem.BomRow.ReferencedDocument.Document
                ' A failed save raises a notification and the loop moves on to the remaining
                ' files.
                If Not doc.Save Then
                    Me.Application.Presenter.Notifications.Notify($"Saving document {doc.FileName} failed.", Nothing)
                End If

            End If
        Next
    End Sub

    Friend Sub SaveNewDrawingNumbers()
        'apply any changes to bom rows
        For Each modelFile In Me._files
            Dim f = modelFile
            Dim foundItem = Me._selections.Where(Function(i) i.BomRow.FileName = f.FileInfo.Name).FirstOrDefault
            If foundItem IsNot Nothing Then
                ' Only variables the item already has are copied, converted to String. The changes
                ' are applied but no document is saved here.
                For Each v In f.Variables
                    If foundItem.HasVariable(v.Key) Then
                        foundItem(v.Key).Value = CType(v.Value, String)

                    End If
                Next
                foundItem.ApplyChanges()
            End If
        Next
    End Sub

End Class
End Namespace
