' Defines the tasks a copy mode runs over document presenters and the feeds those tasks report
' back. DocumentPresenterTask binds a task to one presenter and adds that presenter's document to
' the task XML. The concrete tasks delete a copied file, propose a target directory and file name,
' decide library component status through a list of rules, rewrite reference paths in a copied
' document and check the proposed names across all documents. Execute returns nothing, so results
' travel as FeedBase-derived objects pushed through NotifyOnNext, carrying the presenter plus
' values such as proposed names, library status or a completion flag. Paths are joined by plain
' concatenation, so directory names are expected to end with the directory separator, which
' FileNameTask enforces on the copy mode's target directory.
Imports System.IO
Imports System.Reactive.Linq
Imports System.Windows
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.CopySettings
Imports SolbeLia.ObveVik.CopySettings.LibraryComponentRules
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNamingRules
Imports SolbeLia.Interfaces.ObveVik.CopySettings.LibraryComponentRules
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Common.Xml
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.ObveVik.CopyMode
Imports SolbeLia.Library.Application
Imports SolbeLia.NumberGenerator

''' <summary>
''' Removes the file of the copy made for a checked presenter, reporting the attempt and any failure
''' as feeds.
''' </summary>
Public Class DeleteCopiedFileTask : Inherits DocumentPresenterTask

    Friend Sub New(ByVal documentPresenter As DocumentPresenter)
        MyBase.New(documentPresenter)
    End Sub

    Public Overrides Sub Execute()
        ' Unchecked presenters are skipped before any file check, so their copies are left on
        ' disk.
        If Not Me.DocumentPresenter.IsChecked Then Return
        If Me.DocumentPresenter.CopiedDocument Is Nothing Then
            'no copied document, just do nothing
        Else
            Dim copiedDocFullPath As String = Me.DocumentPresenter.CopiedDocument.FullPath
            ' A copy whose file is already gone produces no feed at all.
            If File.Exists(copiedDocFullPath) Then
                ' The copied document's connection is closed before deleting, so the document no
                ' longer holds the file while File.Delete runs.
                Me.DocumentPresenter.CopiedDocument.CloseConnection()
                Me.NotifyOnNext(New SolbeLia.Library.FeedBase(String.Format("Deleting file {0}", copiedDocFullPath), Me.GetType.Name, TraceLevel.Info))
                Try
                    File.Delete(copiedDocFullPath)
                Catch ex As Exception
                    Me.NotifyOnNext(New SolbeLia.Library.FeedBase(
                                        String.Format("Failed to delete file {0}: {1}", copiedDocFullPath, ex.Message), Me.GetType.Name, TraceLevel.Error))
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Describes the planned action from the current copy: "Delete file part.prt" when a copy
    ''' exists, otherwise "Do nothing".
    ''' </summary>
    Public Overrides Function ToString() As String
        If Me.DocumentPresenter.CopiedDocument IsNot Nothing Then
            Return String.Format("Delete file {0}", Me.DocumentPresenter.CopiedDocument.FileName)
        Else
            Return "Do nothing"
        End If

    End Function

End Class

''' <summary>
''' Base for tasks that act on exactly one presenter, which is fixed at construction and exposed
''' read-only.
''' </summary>
Public MustInherit Class DocumentPresenterTask : Inherits Library.Task
    Dim _documentPresenter As DocumentPresenter

    Friend Sub New(ByVal document As DocumentPresenter)
        _documentPresenter = document
    End Sub

    Public ReadOnly Property DocumentPresenter() As DocumentPresenter
        Get
            Return _documentPresenter
        End Get
    End Property

    ''' <summary>
    ''' Extends the base task XML with a Document child holding the context type, file name and full
    ''' path of the presenter's Document, not its CopiedDocument, so the presenter must have a
    ''' Document when this runs.
    ''' </summary>
    Public Overrides Function ToXml() As System.Xml.Linq.XElement
        Dim xParent As XElement = MyBase.ToXml()
        Dim xDocument As XElement = New XElement("Document")
        xDocument.Add(New XElement("Context", _documentPresenter.Document.Context.ContextType))
        xDocument.Add(New XElement("FileName", _documentPresenter.Document.FileName))
        xDocument.Add(New XElement("FullPath", _documentPresenter.Document.FullPath))
        xParent.Add(xDocument)
        Return xParent
    End Function

End Class


Namespace CopyModeAutomation

    ''' <summary>
    ''' Works out where a presenter's copy should go and reports it as a FilenameFeed rather than
    ''' storing it.
    ''' </summary>
    Public Class FileNameTask : Inherits DocumentPresenterTask
        Dim _profile As SolbeLia.ObveVik.Profile
        ''' <summary>
        ''' Holds the copy mode passed in; its target directory is normalised in the constructor and
        ''' then read for every proposal.
        ''' </summary>
        Private _copyMode As CopyMode
        Private _rootDocumentPresenter As DocumentPresenter

        Public Sub New(ByVal documentPresenter As DocumentPresenter,
                       ByVal rootDocumentPresenter As DocumentPresenter,
                       ByVal profile As SolbeLia.ObveVik.Profile,
                       ByRef copyMode As CopyMode)
            MyBase.New(documentPresenter)
            _rootDocumentPresenter = rootDocumentPresenter

            ' A missing profile fails immediately with ArgumentNullException; the root presenter
            ' and copy mode are not checked here.
            If profile Is Nothing Then
                Throw New ArgumentNullException("profile")
            Else
                _profile = profile
            End If

            _copyMode = copyMode

            ' Appends the separator so later concatenation works: a target "C:\Out" becomes
            ' "C:\Out\", and joining "bolt.prt" gives "C:\Out\bolt.prt" instead of
            ' "C:\Outbolt.prt". A Nothing directory is left as it is, and a directory already
            ' ending in the separator is not changed.
            If _copyMode.TargetDirectoryName IsNot Nothing AndAlso Not _copyMode.TargetDirectoryName.EndsWith(IO.Path.DirectorySeparatorChar) Then
                _copyMode.TargetDirectoryName = String.Concat(_copyMode.TargetDirectoryName, IO.Path.DirectorySeparatorChar)
            End If

        End Sub


        ''' <summary>
        ''' Every presenter gets the same target directory from the copy mode; the argument is not
        ''' consulted.
        ''' </summary>
        Public Function GetProposedDirectoryNameFor(ByVal document As SolbeLia.ObveVik.DocumentPresenter) As String

            Return _copyMode.TargetDirectoryName
        End Function


        ''' <summary>
        ''' The proposal is the presenter's original file name unchanged, so copies keep their names
        ''' and differ only in directory.
        ''' </summary>
        Public Function GetProposedFileNameFor(ByVal documentPresenter As DocumentPresenter) As String

            Return documentPresenter.OriginalFileName

        End Function

        ''' <summary>
        ''' Returns the text from the last dot onward, dot included: "bolt.prt" gives ".prt",
        ''' "README" gives an empty string, and Nothing or an empty path also gives an empty string.
        ''' </summary>
        Public Shared Function GetExtension(ByVal path As String) As String
            If String.IsNullOrEmpty(path) Then Return String.Empty

            Dim dotPosition As Integer = path.LastIndexOf(".")
            If 0 <= dotPosition Then
                Return path.Substring(dotPosition)
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Strips the directory at the last separator, then cuts at the last dot of what remains:
        ''' "C:\Out\bolt.v2.prt" gives "bolt.v2", "C:\Out\README" gives "README", and ".prt" gives
        ''' an empty string because the dot is at position 0.
        ''' </summary>
        Public Shared Function GetFileNameWithoutExtension(ByVal path As String) As String
            If String.IsNullOrEmpty(path) Then Return String.Empty
            Dim slashPosition As Integer = path.LastIndexOf(IO.Path.DirectorySeparatorChar)
            Dim filename As String
            If 0 <= slashPosition Then
                filename = path.Substring(slashPosition + 1)
            Else
                filename = path
            End If

            Dim dotPosition As Integer = filename.LastIndexOf(".")
            If 0 <= dotPosition Then
                Return filename.Substring(0, dotPosition)
            Else
                Return filename
            End If

        End Function

        Private Function GetValue(documentPresenter As DocumentPresenter, element As XElement, parentValueFunction As Func(Of DocumentPresenter, String)) As String

            Dim returnVal As Object = Nothing

            Select Case element.Name.LocalName
                Case "Parameter"
                Case "String"
                    returnVal = element.@Value
                Case "Separator"
                    returnVal = element.@Value
                Case "DirectorySeparator"
                    returnVal = IO.Path.DirectorySeparatorChar
                Case "ParentValue"
                    If documentPresenter.ParentPresenter Is Nothing Then
                        returnVal = String.Empty
                    Else
                        returnVal = parentValueFunction(documentPresenter.ParentPresenter)
                    End If
                Case "OriginalValue"
                    returnVal = GetFileNameWithoutExtension(documentPresenter.Document.FileName)
            End Select

            If returnVal Is Nothing Then
                Return String.Empty
            Else
                Return returnVal.ToString()
            End If

        End Function

        ''' <summary>
        ''' Both names are computed and only sent in the feed; this runs whether or not the
        ''' presenter is checked, and the presenter itself is not updated here.
        ''' </summary>
        Public Overrides Sub Execute()
            Dim proposedFileName As String = GetProposedFileNameFor(DocumentPresenter)
            Dim proposedDirectoryName As String = GetProposedDirectoryNameFor(DocumentPresenter)
            Me.NotifyOnNext(New FilenameFeed(String.Format("Generating filename for document {0}", DocumentPresenter.Document.FileName), Me.GetType.Name, DocumentPresenter, proposedDirectoryName, proposedFileName))
        End Sub


        Public Overrides Function ToString() As String
            Return String.Format("Generate filename for {0}", DocumentPresenter.OriginalFileName)
        End Function

    End Class

    ''' <summary>
    ''' Feed carrying the directory and file name proposed for one presenter.
    ''' </summary>
    Public Class FilenameFeed : Inherits DocumentPresenterFeed
        Dim _newFileName As String
        Dim _newDirectoryName As String

        Public Sub New(ByVal message As String, ByVal source As Object, ByVal document As SolbeLia.ObveVik.DocumentPresenter, ByVal newDirectoryName As String, ByVal newFileName As String)
            ' Shorter form that defaults the trace level to Info.
            Me.New(message, source, TraceLevel.Info, document, newDirectoryName, newFileName)
        End Sub

        Public Sub New(ByVal message As String, ByVal source As Object, ByVal traceLevel As TraceLevel, ByVal document As SolbeLia.ObveVik.DocumentPresenter, ByVal newDirectoryName As String, ByVal newFileName As String)
            MyBase.New(message, source, traceLevel, document)
            _newFileName = newFileName
            _newDirectoryName = newDirectoryName
        End Sub

        Public ReadOnly Property NewFileName() As String

            Get
                Return _newFileName
            End Get
        End Property

        Public ReadOnly Property NewDirectoryName() As String
            Get
                Return _newDirectoryName
            End Get
        End Property

        ''' <summary>
        ''' Adds NewFileName and NewDirectoryName only when they are non-empty, so a missing element
        ''' in the XML means Nothing or an empty string.
        ''' </summary>
        Public Overrides Function ToXml() As System.Xml.Linq.XElement
            Dim element As XElement = MyBase.ToXml()

            If Not String.IsNullOrEmpty(_newFileName) Then element.Add(New XElement("NewFileName", _newFileName))
            If Not String.IsNullOrEmpty(_newDirectoryName) Then element.Add(New XElement("NewDirectoryName", _newDirectoryName))

            Return element
        End Function
    End Class

    Public Class GenerateSingleValueNumbersTask : Inherits SolbeLia.Library.Task

        Private _numberGenerators As SolbeLia.ObveVik.NumberGeneratorsSection

        Friend Sub New(ByVal numberGenerators As SolbeLia.ObveVik.NumberGeneratorsSection)
            _numberGenerators = numberGenerators
        End Sub

        Public Overrides Sub Execute()


        End Sub


        Public Overrides Function ToString() As String
            Return "RUn ""Single Value For All"" Number Generators"
        End Function
    End Class

    ''' <summary>
    ''' Decides whether a presenter is a library component by asking each rule in turn and reporting
    ''' the outcome as a LibraryComponentFeed.
    ''' </summary>
    Public Class LibraryDocumentTask : Inherits DocumentPresenterTask
        ''' <summary>
        ''' Starts as an empty sequence rather than Nothing, so the loop in Execute needs no null
        ''' check; with no rules the feed reports False.
        ''' </summary>
        Dim _libraryComponentRules As IEnumerable(Of ILibraryComponentRulePresenter) = Enumerable.Empty(Of ILibraryComponentRulePresenter)()
        Friend Sub New(ByVal document As SolbeLia.ObveVik.DocumentPresenter)
            MyBase.New(document)
        End Sub

        Public Overrides Sub Execute()
            Dim isLibraryComponent As Boolean = False
            ' The flag is reassigned on every rule, and the first rule answering True ends the
            ' loop, so True from any rule wins.
            For Each rule As ILibraryComponentRulePresenter In _libraryComponentRules
                Try
                    isLibraryComponent = rule.IsLibraryComponent(Me.DocumentPresenter)
                Catch ex As System.Collections.Generic.KeyNotFoundException
                    System.Diagnostics.Trace.WriteLine(ex.ToString)
                End Try
                If isLibraryComponent Then Exit For
            Next
            ' The feed is sent even when no rule matched, so consumers receive a status for every
            ' execution.
            Me.NotifyOnNext(New LibraryComponentFeed(Me.DocumentPresenter, isLibraryComponent))
        End Sub


        Public Overrides Function ToString() As String
            Return String.Format("Check library component status of {0}", Me.DocumentPresenter.OriginalFileName)
        End Function
    End Class

    ''' <summary>
    ''' Feed with the library component result for one presenter; its source is always the
    ''' LibraryDocumentTask type name, whoever constructs it.
    ''' </summary>
    Public Class LibraryComponentFeed : Inherits DocumentPresenterFeed
        Dim _copyWithOriginalName As Boolean
        Dim _value As Boolean

        Friend Sub New(ByVal documentPresenter As DocumentPresenter, ByVal value As Boolean)
            MyBase.New(String.Format("Library component status of {0} = {1}", documentPresenter.Document.FileName, value), GetType(LibraryDocumentTask).Name, documentPresenter)
            _value = value
        End Sub

        Public ReadOnly Property CopyWithOriginalName() As Boolean

            Get
                Return _copyWithOriginalName
            End Get
        End Property

        Public ReadOnly Property Value() As Boolean

            Get
                Return _value
            End Get
        End Property

        ''' <summary>
        ''' Appends both flags through XML literals; Boolean content is written as "true" or
        ''' "false".
        ''' </summary>
        Public Overrides Function ToXml() As System.Xml.Linq.XElement
            Dim element As XElement = MyBase.ToXml()
            element.Add(<Value><%= _value %></Value>)
            element.Add(<CopyWithOriginalName><%= _copyWithOriginalName %></CopyWithOriginalName>)

            Return element
        End Function
    End Class

    Public Class GenerateNumberTask : Inherits DocumentPresenterTask

        Private _numberGenerators As NumberGeneratorsSection

        Friend Sub New(ByVal document As DocumentPresenter, ByVal numberGenerators As NumberGeneratorsSection)
            MyBase.New(document)
            _numberGenerators = numberGenerators
        End Sub

        Public Overrides Sub Execute()

        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("Generate new number for {0}", Me.DocumentPresenter.OriginalFileName)
        End Function

    End Class

    ''' <summary>
    ''' Rewrites the reference paths inside a checked presenter's document from the referenced
    ''' files' original locations to their new ones.
    ''' </summary>
    Public Class UpdateReferencesTask : Inherits DocumentPresenterTask

        Friend Sub New(ByVal document As DocumentPresenter)
            MyBase.New(document)
        End Sub

        Public Overrides Sub Execute()
            If Not Me.DocumentPresenter.IsChecked Then Return
            Dim cadDocument As IDocument = Me.DocumentPresenter.CopiedDocument
            ' Both preconditions throw InvalidOperationException instead of sending a feed: the
            ' copy must exist and be in the Base context.
            If cadDocument Is Nothing Then Throw New InvalidOperationException("Cannot update references: copiedDocument == NULL")
            If cadDocument.Context.ContextType <> DocumentContextType.Base Then Throw New InvalidOperationException(String.Format("Failed to update references: document is in {0} context", cadDocument.Context.ContextType))
            Me.DocumentPresenter.CopiedDocument.OpenConnection(False)
            ' Keeps references other than CalculatedFromDrawingNumber, Original and
            ' ReferenceCollection and maps them to the referenced presenters; the query is lazy,
            ' so Count and the For Each below each enumerate it.
            Dim existingRefs As IEnumerable(Of IDocumentPresenter) = Me.DocumentPresenter.ReferencedDocuments.
                Where(Function(ref) ref.ReferenceType <> DocumentReferenceType.CalculatedFromDrawingNumber And
                                    ref.ReferenceType <> DocumentReferenceType.Original And
                                    ref.ReferenceType <> SolbeLia.Interfaces.ObveVik.CopyMode.DocumentReferenceType.ReferenceCollection).
            Select(Function(ref) ref.ReferencedDocument)
            ' Skips the rewrite when nothing remains, or when the document is a library component
            ' not copied with its original name: IsLibraryComponent True with
            ' CopyWithOriginalFileName False skips, while True with True proceeds.
            If existingRefs.Count > 0 AndAlso Not (Me.DocumentPresenter.IsLibraryComponent AndAlso Not Me.DocumentPresenter.CopyWithOriginalFileName) Then
                Dim oldReference As String
                Dim newReference As String
                For Each reference As IDocumentPresenter In existingRefs
                    ' Unchecked references are left pointing at their original path.
                    If reference.IsChecked Then
                        ' Old and new paths are built by concatenation, relying on directory names
                        ' ending in the separator: "C:\Src\" with "bolt.prt" becomes
                        ' "C:\Src\bolt.prt".
                        oldReference = String.Concat(reference.OriginalDirectoryName, reference.OriginalFileName)
                        newReference = String.Concat(reference.NewDirectoryName, reference.NewFileName)
                        Me.NotifyOnNext(New UpdateReferencesFeed(String.Format("Replacing reference {0} in {1}", newReference, Me.DocumentPresenter.NewFileName), Me.GetType.Name, reference, False))
                        Me.DocumentPresenter.Document.ReplaceReferencedDocument(oldReference, newReference)
                    End If
                Next
                ' Save and close run once after all replacements and only inside this branch, so a
                ' skipped document is neither saved nor closed here.
                Me.DocumentPresenter.Document.Save()
                Me.DocumentPresenter.Document.CloseConnection()
                ' The closing feed carries this presenter with completed set to True, whereas each
                ' per-reference feed carries the reference with False.
                Me.NotifyOnNext(New UpdateReferencesFeed(String.Format("Finished replacing references in {0}", Me.DocumentPresenter.NewFileName), Me.GetType.Name, Me.DocumentPresenter, True))
            End If

        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("Updating references of {0}", Me.DocumentPresenter.NewFileName)
        End Function
    End Class

    ''' <summary>
    ''' Feed for reference rewriting; IsCompleted tells the final per-document message from the
    ''' per-reference ones.
    ''' </summary>
    Public Class UpdateReferencesFeed : Inherits DocumentPresenterFeed


        Dim _completed As Boolean

        Friend Sub New(ByVal message As String, ByVal source As Object, ByVal document As SolbeLia.ObveVik.DocumentPresenter, ByVal completed As Boolean)
            MyBase.New(message, source, document)
            _completed = completed
        End Sub

        Friend Sub New(ByVal message As String, ByVal source As Object, ByVal traceLevel As TraceLevel, ByVal document As SolbeLia.ObveVik.DocumentPresenter, ByVal completed As Boolean)
            MyBase.New(message, source, traceLevel, document)
            _completed = completed
        End Sub

        Public ReadOnly Property IsCompleted() As Boolean
            Get
                Return _completed
            End Get
        End Property


    End Class

    ''' <summary>
    ''' Checks proposed names for all presenters and sends one FileNameErrorFeed per problem found,
    ''' without stopping at the first, so one document can collect several feeds.
    ''' </summary>
    Public Class ValidateFileNamesTask : Inherits SolbeLia.Library.Task

        Private _allDocuments As IEnumerable(Of IDocumentPresenter)

        Friend Sub New(ByVal allDocuments As IEnumerable(Of IDocumentPresenter))
            _allDocuments = allDocuments
        End Sub

        Public Overrides Sub Execute()
            'Check for empty filenames.
            For Each document As DocumentPresenter In _allDocuments
                ' The first pass covers only checked documents.
                If document.IsChecked Then
                    ' The directory is tested before the file name, so a document missing both
                    ' reports only the directory problem.
                    If String.IsNullOrEmpty(document.NewDirectoryName) Then
                        Me.NotifyOnNext(New FileNameErrorFeed("Directory name is null or empty.", Me.GetType.Name, document))
                    ElseIf String.IsNullOrEmpty(document.NewFileName) Then
                        Me.NotifyOnNext(New FileNameErrorFeed("Filename is null or empty.", Me.GetType.Name, document))
                    Else
                        'Test that the full path is valid.
                        Try
                            Dim fullPath As String = String.Concat(document.NewDirectoryName, document.NewFileName)
                            ' Creating the FileInfo throws for paths the file system rejects, such
                            ' as invalid characters; the message is reported as a feed. A relative
                            ' result like "out\bolt.prt" passes that step but fails the rooted
                            ' check.
                            Dim fileInfo As New IO.FileInfo(fullPath)

                            If Not IO.Path.IsPathRooted(fullPath) Then
                                Me.NotifyOnNext(New FileNameErrorFeed("The path is not rooted.", Me.GetType.Name, document))
                            End If

                        Catch ex As Exception
                            Me.NotifyOnNext(New FileNameErrorFeed(ex.Message, Me.GetType.Name, document))

                        End Try
                    End If

                    'Check that the file is not going to be renamed to any document which it references.
                    For Each ref As IDocumentReferencePresenter In document.ReferencedDocuments
                        ' Looks two levels down: for each non-collection reference, it scans that
                        ' document's own non-collection references and flags this document when
                        ' one of them, other than the document itself, has an original name equal
                        ' to this document's new name, ignoring case. So "NUT.PRT" clashes with a
                        ' grandchild originally named "nut.prt".
                        If ref.ReferenceType <> DocumentReferenceType.ReferenceCollection Then
                            For Each refRef As IDocumentReferencePresenter In ref.ReferencedDocument.ReferencedDocuments
                                If refRef.ReferenceType <> DocumentReferenceType.ReferenceCollection Then
                                    If refRef.ReferencedDocument IsNot document And refRef.ReferencedDocument.OriginalFileName.ToLower = document.NewFileName.ToLower Then
                                        Me.NotifyOnNext(New FileNameErrorFeed(String.Format("New filename equals to old filename of some other component in {0}.", ref.ReferencedDocument.OriginalFileName), Me.GetType.Name, document))
                                    End If
                                End If
                            Next
                        End If

                    Next
                End If
            Next

            'Check that every file gets a different name.
            For i As Integer = 0 To _allDocuments.Count - 2
                Dim firstPresenter As DocumentPresenter = _allDocuments(i)
                For j As Integer = i + 1 To _allDocuments.Count - 1
                    If IsCanceled Then Exit Sub
                    Dim secondPresenter As DocumentPresenter = _allDocuments(j)
                    Try
                        If String.Equals(firstPresenter.NewFileName, secondPresenter.NewFileName, StringComparison.CurrentCultureIgnoreCase) Then
                            Me.NotifyOnNext(New FileNameErrorFeed("FileName is not unque.", Me.GetType.Name, firstPresenter))
                            Me.NotifyOnNext(New FileNameErrorFeed("FileName is not unque.", Me.GetType.Name, secondPresenter))
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                Next
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Feed reporting one filename problem for one presenter, using the base class's default trace
    ''' level.
    ''' </summary>
    Public Class FileNameErrorFeed : Inherits DocumentPresenterFeed
        Friend Sub New(ByVal message As String, ByVal source As Object, ByVal document As SolbeLia.ObveVik.DocumentPresenter)
            MyBase.New(message, source, document)
        End Sub
    End Class

End Namespace
