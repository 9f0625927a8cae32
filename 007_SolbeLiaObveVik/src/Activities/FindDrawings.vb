' Finds drawing files that sit in the same folder as a part or assembly and share its base file
' name, then runs the ForEachDrawing delegate once for each match with a new BomRow built from
' that drawing. Execute checks the input row and its folder, builds a lazy file search and stores
' the search's enumerator in an implementation variable. EnumerateNext advances that enumerator by
' one file per call and is also the delegate's completion callback, so drawings are handled
' strictly one after another. SearchDocumentsEnumerator does the file-system matching by document
' extension.
Imports System.Activities
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Documents")>
    Public Class FindDrawings
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Gets or sets a value indicating whether to search drawings in sub-directories.
        ''' </summary>
        <DescriptionAttribute("If set to True, traverses sub-directories while searching for drawings.")>
        <CategoryAttribute("Behavior")>
        Public Property IncludeSubFolders As InArgument(Of Boolean) = New InArgument(Of Boolean)(New Literal(Of Boolean)(False))

        ''' <summary>
        ''' Gets or sets the row whose related drawings are searched.
        ''' </summary>
        <DescriptionAttribute("BomRow whose related drawings should be found.")>
        <RequiredArgument>
        <CategoryAttribute("Input")>
        Public Property BomRow As InArgument(Of IBomRow) = New InArgument(Of IBomRow)(New VisualBasicValue(Of IBomRow)("BomRow"))

        ''' <summary>
        ''' The delegate to process the activity.
        ''' </summary>
        <Browsable(False)>
        Public Property ForEachDrawing As BomRowDelegate

        ''' <summary>
        ''' Metadata caching.
        ''' </summary>
        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            ' The enumerator is registered as an implementation variable so that EnumerateNext,
            ' which runs later as a callback, reads the same per-instance enumerator that Execute
            ' stored.
            metadata.AddImplementationVariable(_enumerator)
        End Sub

        ''' <summary>
        ''' Executes the activity.
        ''' </summary>
        ''' <param name="context">The execution context.</param>
        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = Me.GetObveVik(context)
            ' When cancellation is requested or no handler body is attached, the method returns
            ' before base Execute runs and before any search.
            If cw.IsCancellationRequested OrElse Me.ForEachDrawing Is Nothing OrElse Me.ForEachDrawing.Handler Is Nothing Then
                Return
            End If
            MyBase.Execute(context)
            ' A disabled activity completes at once without searching.
            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            ' The argument is typed as IBomRow but cast to the concrete BomRow. DirectCast lets
            ' Nothing through, and the next check turns that into an ArgumentException.
            Dim parentRow = DirectCast(Me.BomRow.Get(context), BomRow)
            If parentRow Is Nothing Then
                Throw New ArgumentException("Parent row is not defined.")
            End If

            ' Not binds tighter than And, so this reads (not a cut-list item and a part) or an
            ' assembly. For example, a cut-list part fails, a plain part or any assembly passes,
            ' and every other row completes without a search.
            If (Not parentRow.IsCutListItem And parentRow.IsPart) Or parentRow.IsAssembly Then

                ' Drawings are searched in the folder of the row's own file. A FullPath with no
                ' folder part gives an empty name and raises the exception below.
                Dim searchDirectoryName = System.IO.Path.GetDirectoryName(parentRow.FullPath)
                If String.IsNullOrEmpty(searchDirectoryName) Then
                    Throw New ArgumentException("Directory name is empty.")
                ElseIf Not System.IO.Directory.Exists(searchDirectoryName) Then
                    Throw New System.IO.DirectoryNotFoundException($"Directory not found: {searchDirectoryName}")
                End If

                ' The pattern is the row's file name without its extension, so a FileName of
                ' Bracket with any extension gives Bracket. SearchDocumentsEnumerator then appends
                ' the drawing extension.
                Dim searchPattern = System.IO.Path.GetFileNameWithoutExtension(parentRow.FileName)
                ' Only drawings are requested. The search is lazy, so the disk is not touched
                ' until the enumerator is first advanced.
                Dim searchDocumentsEnumerator = New SearchDocumentsEnumerator(cw.DocumentManagerMode,
                                                                            searchDirectoryName, searchPattern,
                                                                            includeParts:=False,
                                                                            includeAssemblies:=False,
                                                                            includeDrawings:=True,
                                                                            Me.IncludeSubFolders.Get(context))

                _enumerator.Set(context, searchDocumentsEnumerator.Result.GetEnumerator)

                ' Nothing is passed for instance and output because this first call is not a
                ' completion callback. It schedules the first drawing, or completes the activity
                ' if none match.
                EnumerateNext(context, Nothing, Nothing)
            Else
                Me.OnCompleted(context)
                Return

            End If


        End Sub

        ''' <summary>
        ''' Enumerates the found drawings.
        ''' </summary>
        ''' <param name="context">The execution context.</param>
        ''' <param name="instance">The completion activity instance..</param>
        ''' <param name="output">The completion output.</param>
        Private Sub EnumerateNext(context As NativeActivityContext, instance As ActivityInstance, output As IDictionary(Of String, Object))
            ' Called once from Execute and then after each ForEachDrawing run finishes, so each
            ' call handles at most one file.
            Dim e = _enumerator.Get(context)

            ' Cancellation is checked before MoveNext, so a cancel stops the loop between drawings
            ' and falls through to dispose and complete.
            If Not Me.IsCancellationRequested(context) AndAlso e.MoveNext Then
                Dim docref As DocumentReference = Me.GetObveVik(context).DocumentManagerMode.DocumentReferences.GetReference(e.Current, Nothing, Nothing, False)
                docref.Read(Nothing, False)

                ' The input row is read again because this runs in a later callback. It is passed
                ' with the drawing reference to the new row's constructor.
                Dim br = DirectCast(Me.BomRow.Get(context), BomRow)
                Dim row = New BomRow(br, docref, Nothing, False, False, False, False, String.Empty)


                Dim arguments As IDictionary(Of String, Object) = New Dictionary(Of String, Object)

                ' ScheduleDelegate binds values by name, so this key has to match the name of the
                ' delegate's argument.
                arguments("BomRow") = row

                context.ScheduleDelegate(Me.ForEachDrawing, arguments, AddressOf Me.EnumerateNext, Nothing)
            Else
                ' Disposing ends the lazy file enumeration, whether the matches ran out or
                ' cancellation was requested.
                e.Dispose()
                Me.OnCompleted(context)
            End If
        End Sub

        ''' <summary>
        ''' Holds the current position in the found paths between callbacks. It is set in Execute
        ''' and read in EnumerateNext.
        ''' </summary>
        Private ReadOnly _enumerator As New Variable(Of IEnumerator(Of String))
    End Class

    ''' <summary>
    ''' Searches a directory for documents whose names start with a pattern.
    ''' </summary>
    Public Class SearchDocumentsEnumerator
        ''' <summary>
        ''' The class only stores the search inputs. The search itself runs each time Result is
        ''' enumerated.
        ''' </summary>
        Private ReadOnly _documentManagerMode As DocumentManagerMode
        Private ReadOnly _directoryName As String
        Private ReadOnly _searchPattern As String
        Private ReadOnly _includeParts As Boolean
        Private ReadOnly _includeAssemblies As Boolean
        Private ReadOnly _includeDrawings As Boolean
        Private ReadOnly _includeSubdirectories As Boolean

        Friend Sub New(documentManagerMode As DocumentManagerMode, directoryName As String, searchPattern As String, includeParts As Boolean, includeAssemblies As Boolean, includeDrawings As Boolean, includeSubdirectories As Boolean)
            _documentManagerMode = documentManagerMode
            _directoryName = directoryName
            _searchPattern = searchPattern
            _includeParts = includeParts
            _includeDrawings = includeDrawings
            _includeAssemblies = includeAssemblies
            _includeSubdirectories = includeSubdirectories
        End Sub

        ''' <summary>
        ''' Gets the full paths of the found documents.
        ''' </summary>
        Friend ReadOnly Property Result As IEnumerable(Of String)
            Get
                ' Each read returns a fresh lazy sequence, so enumerating it twice searches the
                ' disk twice.
                Return GetResults()
            End Get
        End Property

        ''' <summary>
        ''' Matches are yielded in a fixed order: parts first, then assemblies, then drawings. Each
        ''' group is searched only when its flag is set.
        ''' </summary>
        Private Iterator Function GetResults() As IEnumerable(Of String)
            Dim searchOption As System.IO.SearchOption
            If _includeSubdirectories Then
                searchOption = System.IO.SearchOption.AllDirectories
            Else
                searchOption = System.IO.SearchOption.TopDirectoryOnly
            End If

            If _includeParts Then
                ' The pattern is the base name plus the extension from the document context
                ' service, with no wildcard added. Matching then follows Directory.EnumerateFiles
                ' pattern rules.
                Dim partPattern = _searchPattern & _documentManagerMode.DocumentContextService.GetFileExtension(Interfaces.Cad.DocumentType.Part)
                Dim partFiles = System.IO.Directory.EnumerateFiles(_directoryName, partPattern, searchOption)
                For Each fileName In partFiles
                    ' A part path is skipped if it contains a tilde anywhere in the full path,
                    ' including folder names.
                    If Not fileName.Contains("~") Then
                        Yield fileName
                    End If
                Next
            End If

            If _includeAssemblies Then
                Dim assemblyPattern = _searchPattern & _documentManagerMode.DocumentContextService.GetFileExtension(Interfaces.Cad.DocumentType.Assembly)
                Dim assemblyFiles = System.IO.Directory.EnumerateFiles(_directoryName, assemblyPattern, searchOption)
                For Each fileName In assemblyFiles
                    ' Assembly and drawing paths are skipped only when they contain the sequence
                    ' tilde-dollar.
                    If Not fileName.Contains("~$") Then
                        Yield fileName
                    End If
                Next
            End If

            If _includeDrawings Then
                Dim drawingPattern = _searchPattern & _documentManagerMode.DocumentContextService.GetFileExtension(Interfaces.Cad.DocumentType.Drawing)
                Dim drawingFiles = System.IO.Directory.EnumerateFiles(_directoryName, drawingPattern, searchOption)
                For Each fileName In drawingFiles
                    If Not fileName.Contains("~$") Then
                        Yield fileName
                    End If
                Next
            End If
        End Function
    End Class
End Namespace
