' Exports the current document as a copy in one of a fixed list of formats, with the file name
' built at run time by child activities. Execute pushes a fresh StringBuilderWrapper onto the
' shared StringBuilder stack and schedules the composer sequence, whose activities append to
' whatever builder is on top. FileNameComposed pops it, takes the text as a path without extension
' and adds the extension of the format chosen by FileFormatDefinitionIndex. It then saves a copy.
' Formats flagged for activation first make the document active in the sheet context and restore
' the previous active document afterwards.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Activities
Imports System.Activities.Statements
Imports System.Collections.ObjectModel
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Exports the document to the requested file format.
    ''' </summary>
    <Designer("SolbeLia.ObveVik.Activities.ExportDocumentDesigner, SolbeLia.ObveVik.Activities"), ToolboxBitmap(GetType(ExportDocument), "SaveAsWebPageHS.png")>
    Public Class ExportDocument
        Inherits ActivityBase

#Region " Nested Types "
        ''' <summary>
        ''' One export format: a display name plus either a fixed extension or a function that picks
        ''' the extension from the document.
        ''' </summary>
        Public Class FileFormatDefinition

#Region " Private Fields "
            Private _name As String
            Private _extension As String
            ''' <summary>
            ''' True for formats that need the document active in the sheet context before saving;
            ''' in this list only JPEG, PNG and TIF set it.
            ''' </summary>
            Private _shouldActivateDocument As Boolean
#End Region

#Region " Constructors "
            Public Sub New(ByVal name As String, ByVal extension As String, Optional ByVal shouldActivate As Boolean = False)
                _name = name
                _extension = extension
                _shouldActivateDocument = shouldActivate
            End Sub

            ''' <summary>
            ''' For formats whose extension depends on the document type; passing Nothing keeps the
            ''' default delegate, which returns _extension.
            ''' </summary>
            Public Sub New(ByVal name As String, ByVal getExtension As Func(Of IDocument, String), Optional ByVal shouldActivate As Boolean = False)
                _name = name
                _extension = Extension
                _shouldActivateDocument = shouldActivate
                If getExtension IsNot Nothing Then
                    _getExtension = getExtension
                End If
            End Sub
#End Region

#Region " Properties "
            Public ReadOnly Property Name As String
                Get
                    Return _name
                End Get
            End Property
            Public ReadOnly Property Extension As String
                Get
                    Return _extension
                End Get
            End Property
            Public ReadOnly Property ShouldActivatedocument As Boolean
                Get
                    Return _shouldActivateDocument
                End Get
            End Property

            ''' <summary>
            ''' Field initializers run before the constructor body, so every instance starts with
            ''' this default and the delegate constructor can replace it.
            ''' </summary>
            Private _getExtension As New Func(Of IDocument, String)(AddressOf InternalGetExtension)
            ''' <summary>
            ''' Callers use this rather than Extension because it covers both constructor forms.
            ''' </summary>
            Public ReadOnly Property GetExtension As Func(Of IDocument, String)
                Get
                    Return _getExtension
                End Get
            End Property

            Private Function InternalGetExtension(ByVal ref As IDocument) As String
                Return _extension
            End Function

            Public Overrides Function ToString() As String
                Return _name
            End Function
#End Region

        End Class
#End Region

#Region " Private Fields "
        ''' <summary>
        ''' Position in _fileFormats of the selected format. FileNameComposed indexes the list with
        ''' it, so a value outside 0 to 24 throws ArgumentOutOfRangeException, and reordering the
        ''' list changes which format an index selects.
        ''' </summary>
        Private _FileFormatDefinitionIndex As Integer
        Private _fileFormats As New List(Of FileFormatDefinition)
        ''' <summary>
        ''' Holds the composer activities added through ComposeFileNameActivities.
        ''' </summary>
        Private _composeFileName As New Sequence
        ''' <summary>
        ''' Per-execution holder for the builder, so the completion callback reads the same instance
        ''' Execute created.
        ''' </summary>
        Private _fileNameComposer As New Variable(Of StringBuilderWrapper)
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Order matters: index 0 is the native format, and the last three entries are the ones
        ''' that require activation.
        ''' </summary>
        Public Sub New()
            _fileFormats.Add(New FileFormatDefinition("SolidWorks files (*.SLDPRT, *.SLDASM, *.SLDDRW)", AddressOf GetExtension_SolidWorks))
            _fileFormats.Add(New FileFormatDefinition("Parasolid (*.x_t)", ".x_t"))
            _fileFormats.Add(New FileFormatDefinition("Parasolid Binary (*.x_b)", ".x_b"))
            _fileFormats.Add(New FileFormatDefinition("IGES (*.igs)", ".igs"))
            _fileFormats.Add(New FileFormatDefinition("STEP (*.step)", ".step"))
            _fileFormats.Add(New FileFormatDefinition("IFC 2X3 (*.ifc)", ".ifc"))
            _fileFormats.Add(New FileFormatDefinition("ACIS (*.sat)", ".sat"))
            _fileFormats.Add(New FileFormatDefinition("VDAFS (*.vda)", ".vda"))
            _fileFormats.Add(New FileFormatDefinition("VRML (*.WRL)", ".wrl"))
            _fileFormats.Add(New FileFormatDefinition("STL (*.stl)", ".stl"))
            _fileFormats.Add(New FileFormatDefinition("eDrawings (*.eprt, *.easm, *.edrw)", AddressOf GetExtension_eDrawings))
            _fileFormats.Add(New FileFormatDefinition("Universal 3D (*.u3d)", ".u3d"))
            _fileFormats.Add(New FileFormatDefinition("3D XML (*.3dxml)", ".3dxml"))
            _fileFormats.Add(New FileFormatDefinition("Microsoft XAML (*.xaml)", ".xaml"))
            _fileFormats.Add(New FileFormatDefinition("CATIA Graphics (*.cgr)", ".cgr"))
            _fileFormats.Add(New FileFormatDefinition("ProE/Creo (*.prt, *.asm)", AddressOf GetExtension_ProE))
            _fileFormats.Add(New FileFormatDefinition("HCG (*.hcg)", ".hcg"))
            _fileFormats.Add(New FileFormatDefinition("HOOPS HSF (*.hsf)", ".hsf"))
            _fileFormats.Add(New FileFormatDefinition("Dxf (*.dxf)", ".dxf"))
            _fileFormats.Add(New FileFormatDefinition("Dwg (*.dwg)", ".dwg"))
            _fileFormats.Add(New FileFormatDefinition("Adope Portable Document Format (*.pdf)", ".pdf"))
            _fileFormats.Add(New FileFormatDefinition("Adope Photosshop Files (*.ai)", ".ai"))
            _fileFormats.Add(New FileFormatDefinition("JPEG (*.jpg)", ".jpg", True))
            _fileFormats.Add(New FileFormatDefinition("Portable Network Graphics (*.png)", ".png", True))
            _fileFormats.Add(New FileFormatDefinition("Tif (*.tif)", ".tif", True))
        End Sub
#End Region

#Region " Properties "
        <Browsable(False)>
        Public Property FileFormatDefinitionIndex() As Integer
            Get
                Return _FileFormatDefinitionIndex
            End Get
            Set(ByVal value As Integer)
                _FileFormatDefinitionIndex = value
            End Set
        End Property

        Public ReadOnly Property FileFormats As IEnumerable(Of FileFormatDefinition)
            Get
                Return _fileFormats
            End Get
        End Property

        Public ReadOnly Property ComposeFileNameActivities As Collection(Of Activity)
            Get
                Return _composeFileName.Activities
            End Get
        End Property
#End Region

#Region " Methods "
        ''' <summary>
        ''' Registering the sequence and the variable lets Execute schedule the one and get or set
        ''' the other at run time.
        ''' </summary>
        Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)

            metadata.AddImplementationChild(_composeFileName)

            metadata.AddImplementationVariable(_fileNameComposer)
        End Sub

        ''' <summary>
        ''' A requested cancellation returns before anything is pushed or scheduled.
        ''' </summary>
        Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
            Dim stacks As New ResourceStacks(context)
            Dim cw As Api.ObveVik = stacks.ObveVik.Peek()
            If (cw) IsNot Nothing AndAlso (cw.CancellationToken.IsCancellationRequested) Then
                Return
            End If

            MyBase.Execute(context)

            Dim sb As New StringBuilderWrapper
            _fileNameComposer.Set(context, sb)

            ' Pushed with Me as owner and popped in FileNameComposed, so composers inside the
            ' sequence append to this builder rather than an outer one.
            stacks.StringBuilder.Push(sb, Me)

            context.ScheduleActivity(_composeFileName, AddressOf FileNameComposed, AddressOf FaultHandler)
        End Sub

        ''' <summary>
        ''' Asks the document context for the native extension of the document's type.
        ''' </summary>
        Private Shared Function GetExtension_SolidWorks(ByVal doc As IDocument) As String
            Return doc.Context.GetFileExtension(doc.Type)
        End Function

        ''' <summary>
        ''' Unmapped types give an empty string, so the copy is saved with no extension added.
        ''' </summary>
        Private Shared Function GetExtension_eDrawings(ByVal doc As IDocument) As String
            Select Case doc.Type
                Case DocumentType.Part : Return ".eprt"
                Case DocumentType.Assembly : Return ".easm"
                Case DocumentType.Drawing : Return ".edrw"
                Case Else : Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Drawings are not mapped, so a drawing exported in this format gets no extension.
        ''' </summary>
        Private Shared Function GetExtension_ProE(ByVal doc As IDocument) As String
            Select Case doc.Type
                Case DocumentType.Part : Return ".prt"
                Case DocumentType.Assembly : Return ".asm"
                Case Else : Return String.Empty
            End Select
        End Function

        Private Sub FileNameComposed(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)
            Dim stacks As New ResourceStacks(context)

            ' Popped first, so the stack stays balanced even when no ObveVik is on the stack.
            stacks.StringBuilder.Pop(Me)

            Dim sb As StringBuilderWrapper = _fileNameComposer.Get(context)
            ' Taken as the full target path without extension; e.g. composed C:\out\bracket with
            ' index 4 saves C:\out\bracket.step.
            Dim fileName As String = sb.Builder.ToString
            Dim fileFormat As FileFormatDefinition = _fileFormats(FileFormatDefinitionIndex)

            Dim cw As Api.ObveVik = stacks.ObveVik.Peek
            If (cw) IsNot Nothing Then
                ' The current reference must already have been read, since its Document is used
                ' directly below.
                Dim reference As Api.DocumentReference = GetCurrentDocumentReference(context)
                Dim documentContextService As IDocumentContextService = reference.Document.Context.ContextService
                Dim filePath As String = reference.Document.FullPath
                Dim fileExt As String = System.IO.Path.GetExtension(filePath)

                reference.Document.OpenConnection(False)

                Dim docs As String() = reference.Document.GetReferencedDocuments()

                ' The document active before export, kept so it can be re-activated; stays Nothing
                ' unless activation is needed.
                Dim activeDoc As IDocument

                activeDoc = Nothing
                Dim mustCloseNewActiveDocument As Boolean = False
                Dim newActiveDocument As IDocument = reference.Document

                ' Only flagged formats touch the active document; without a sheet context the
                ' document is saved as it is.
                If (fileFormat.ShouldActivatedocument = True) Then
                    Dim context_ As IDocumentContext = reference.Document.Context.ContextService.GetContext(DocumentContextType.Sheet)
                    If (context_ IsNot Nothing) Then
                        If Not String.IsNullOrEmpty(context_.ActiveDocumentPath) Then
                            activeDoc = context_.CreateDocumentReader(context_.ActiveDocumentPath).Read
                        End If

                        ' A document already in the sheet context is simply activated; otherwise
                        ' it is opened there and must be closed afterwards.
                        If (reference.Document.Context.ContextType = DocumentContextType.Sheet) Then
                            reference.Document.Activate()
                            newActiveDocument = reference.Document
                        Else
                            newActiveDocument = reference.Document.Open.Read
                            mustCloseNewActiveDocument = True
                        End If
                    End If
                End If

                ' The Finally block undoes activation even when SaveAsCopy throws: an opened copy
                ' is closed and disposed, then the previous document is re-activated and its
                ' reader disposed.
                Try
                ' The extension function gets the document actually saved, which may be the newly
                ' opened one.
                Dim newFile As IDocumentReader = newActiveDocument.SaveAsCopy(fileName & fileFormat.GetExtension(newActiveDocument))

                newFile.Dispose()
                Finally

                If mustCloseNewActiveDocument Then
                    newActiveDocument.Close()
                    newActiveDocument.Dispose()
                End If

                If activeDoc IsNot Nothing Then
                    activeDoc.Activate()
                    activeDoc.Dispose()
                End If
                End Try
            End If

            ' Completion is reported even when no ObveVik instance is on the stack and nothing
            ' was exported.
            MyBase.OnCompleted(context, activity)
        End Sub
#End Region

    End Class
End Namespace
