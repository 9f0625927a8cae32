' Saves the current document under a name composed by child activities, and can also save its
' drawing. Execute pushes a fresh string builder and runs ComposeFileNameActivities.
' FileNameComposed pops the builder, treats its text as a path without extension, and saves the
' document with its original extension appended. When a steel document context exists, the active
' steel document is read first and activated again at the end, and a document outside that context
' is opened for the save and closed afterwards.
Imports System.Activities
Imports System.Activities.Statements
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Reactive.Linq
Imports System.Windows.Forms
Imports SolbeLia.Interfaces.Cad
Imports System.Drawing

Namespace SolbeLia.ObveVik
    <ToolboxBitmap(GetType(SaveDocumentAs), "saveHS.png"), Designer("SolbeLia.ObveVik.Activities.SaveDocumentAsDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SaveDocumentAs
        Inherits ActivityBase

        ''' <summary>
        ''' When True, a drawing beside the original document, carrying the drawing file extension,
        ''' is also saved under the composed prefix.
        ''' </summary>
        Public Property IncludeDrawing As Boolean

        Private ReadOnly _composeFileName As New Sequence()
        Private ReadOnly _fileNameComposer As New Variable(Of StringBuilderWrapper)

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationChild(_composeFileName)
            metadata.AddImplementationVariable(_fileNameComposer)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim resources = New ResourceStacks(context)
            Dim cw = resources.ObveVik.Peek()

            If cw IsNot Nothing AndAlso cw.CancellationToken.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)
            Dim stringBuilder As New StringBuilderWrapper
            _fileNameComposer.Set(context, stringBuilder)
            ' Children such as GenerateFileName and GenerateDirectoryName append to the top
            ' builder, so the name is their output joined in order.
            resources.StringBuilder.Push(stringBuilder, Me)
            context.ScheduleActivity(Me._composeFileName, AddressOf FileNameComposed, AddressOf FaultHandler)
        End Sub

        Private Sub FileNameComposed(context As NativeActivityContext, activity As ActivityInstance)
            Dim resources = New ResourceStacks(context)
            Dim stringBuilders = resources.StringBuilder
            stringBuilders.Pop(Me)

            Dim stringBuilder As StringBuilderWrapper = _fileNameComposer.Get(context)
            Dim fileNamePrefix = stringBuilder.Builder.ToString()
            Dim cw = resources.ObveVik.Peek()

            If cw IsNot Nothing Then
                Dim row = GetCurrentDocumentReference(context)
                Dim contextService = row.Document.Context.ContextService
                Dim fullPath = row.Document.FullPath
                ' The composed text has no extension. For example, prefix "E:\out\P-100" with
                ' original "D:\cad\bracket.prt" gives the save target "E:\out\P-100.prt".
                Dim extension = Path.GetExtension(fullPath)
                row.Document.OpenConnection(False)
                Dim references = row.Document.GetReferencedDocuments()
                Dim activeDoc As IDocument = Nothing
                Dim activeDocReader As IDisposable = Nothing

                Dim steelDocContext = row.Document.Context.ContextService.GetContext(DocumentContextType.Steel)
                Dim wasClosed = False
                Dim currentDoc As IDocument

                If steelDocContext Is Nothing Then

                    currentDoc = row.Document

                Else
                    ' The active steel document is read now so it can be activated again after the
                    ' save; its reader is kept and disposed at the end.
                    If Not String.IsNullOrEmpty(steelDocContext.ActiveDocumentPath) Then
                        Dim steelReader = steelDocContext.CreateDocumentReader(steelDocContext.ActiveDocumentPath)
                        activeDocReader = steelReader
                        activeDoc = steelReader.Read()
                    End If

                    If row.Document.Context.ContextType = DocumentContextType.Steel Then

                        currentDoc = row.Document
                    Else

                        ' A document outside the steel context is opened and read for the save,
                        ' and wasClosed marks it to be closed and disposed afterwards.
                        currentDoc = row.Document.Open().Read()
                        wasClosed = True
                    End If
                End If

                ' The drawing step runs only when the document's SaveAs reports success and
                ' IncludeDrawing is set.
                If currentDoc.SaveAs(fileNamePrefix & extension) AndAlso IncludeDrawing Then
                    Dim drawingExtension = contextService.GetFileExtension(DocumentType.Drawing)
                    ' The drawing is looked for beside the original document, for example
                    ' "D:\cad\bracket" plus the context's drawing extension, and is saved as the
                    ' prefix plus that extension.
                    Dim drawingFullPath = Path.ChangeExtension(fullPath, drawingExtension)
                    If contextService.DocumentExists(drawingFullPath) Then
                        Using documentReader = contextService.CreateDocumentReader(drawingFullPath)
                            Using drawing = documentReader.Read()
                                drawing.OpenConnection(True)
                                If (drawing.SaveAs(fileNamePrefix & drawingExtension)) Then
                                    If drawing.Context.ContextType <> DocumentContextType.Steel Then

                                        ' Outside the steel context the saved drawing is repointed
                                        ' from the old document path to the new document path,
                                        ' then saved again.
                                        drawing.ReplaceReferencedDocument(fullPath, fileNamePrefix & extension)
                                        drawing.Save()
                                    End If
                                End If

                                drawing.CloseConnection()
                            End Using
                        End Using
                    End If
                End If

                ' Restores the earlier state: the document opened here is closed and disposed,
                ' then the previously active steel document is activated again.
                If wasClosed Then
                    currentDoc.Close()
                    currentDoc.Dispose()
                End If

                If activeDoc IsNot Nothing Then
                    activeDoc.Activate()
                    activeDoc.Dispose()
                End If
                If activeDocReader IsNot Nothing Then
                    activeDocReader.Dispose()
                End If
            End If
            MyBase.OnCompleted(context, activity)
        End Sub

        Public ReadOnly Property ComposeFileNameActivities As Collection(Of Activity)
            Get
                Return _composeFileName.Activities
            End Get
        End Property
    End Class
End Namespace
