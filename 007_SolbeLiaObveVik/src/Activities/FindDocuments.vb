' Finds document files under a directory and runs a workflow body once per match. The three
' delegate classes define argument shapes for such bodies, and FindDocuments uses
' FileNameDelegate. Execute checks the directory and search pattern, then builds a
' SearchDocumentsEnumerator filtered by the part, assembly and drawing flags and optional
' sub-folder traversal. It stores an enumerator over that search's Result in an implementation
' variable. EnumerateNext then schedules ForEachFoundDocument for one match at a time and
' re-enters as that body's completion callback. It completes the activity when the matches run out
' or cancellation is requested.
Imports System.Activities
Imports System.ComponentModel
Imports System.IO
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    Public Class FileNameDelegate
        Inherits ActivityDelegate

        Public Property FileName As DelegateInArgument(Of String)

    End Class

    Public Class DirectoryNameDelegate
        Inherits ActivityDelegate

        Public Property DirectoryName As DelegateInArgument(Of String)

    End Class
    ''' <summary>
    ''' Carries file name, directory name and full path as separate arguments; FindDocuments itself
    ''' only schedules FileNameDelegate.
    ''' </summary>
    Public Class FullPathDelegate
        Inherits ActivityDelegate

        Public Property FileName As DelegateInArgument(Of String)
        Public Property DirectoryName As DelegateInArgument(Of String)
        Public Property FullPath As DelegateInArgument(Of String)

    End Class

    <ActivityGroup("Interact with Documents")>
    Public Class FindDocuments
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' All three type filters and sub-folder traversal default to False.
        ''' </summary>
        <Category("Behavior"), Description("If set to True, includes Part documents in search result.")>
        Public Property IncludeParts As InArgument(Of Boolean) = False
        <Category("Behavior"), Description("If set to True, includes Drawing documents in search result.")>
        Public Property IncludeDrawings As InArgument(Of Boolean) = False
        <Category("Behavior"), Description("If set to True, includes Assembly documents in search result.")>
        Public Property IncludeAssemblies As InArgument(Of Boolean) = False
        <Category("Behavior"), Description("If set to True, traverses sub-directories while searching.")>
        Public Property IncludeSubFolders As InArgument(Of Boolean) = False

        <RequiredArgument>
        <Category("Input"), Description("Defines the search pattern used for finding documents.")>
        Public Property SearchPattern As InArgument(Of String)
        <RequiredArgument>
        <Category("Input"), Description("Directory name where to find documents.")>
        Public Property DirectoryName As InArgument(Of String)
        <Browsable(False)>
        Public Property ForEachFoundDocument As FileNameDelegate

        ''' <summary>
        ''' Kept in a workflow variable so the search position survives between scheduled bodies; it
        ''' is registered in CacheMetadata.
        ''' </summary>
        Private ReadOnly _enumerator As New Variable(Of IEnumerator(Of String))

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)

            metadata.AddImplementationVariable(_enumerator)

        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            ' With no body to run, the activity returns before validating inputs or searching.
            If IsCancellationRequested(context) OrElse ForEachFoundDocument Is Nothing OrElse ForEachFoundDocument.Handler Is Nothing Then
                Return
            End If

            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                MyBase.OnCompleted(context)
                Return
            End If

            Dim dirName As String = DirectoryName.Get(context)
            ' Inputs are validated before searching. An empty directory name or pattern raises
            ' ArgumentException, and a directory that does not exist raises
            ' DirectoryNotFoundException.
            If String.IsNullOrEmpty(dirName) Then
                Throw New ArgumentException("Directory name is not defined.")
            End If

            If Not Directory.Exists(dirName) Then
                Throw New DirectoryNotFoundException($"Directory not found: {dirName}")
            End If

            Dim obveVik As ObveVikImplementation = GetObveVik(context)
            Dim searchPattern As String = Me.SearchPattern.Get(context)

            If String.IsNullOrEmpty(searchPattern) Then
                Throw New ArgumentException("Search pattern is not defined.")
            End If

            ' The flags are passed in the order parts, assemblies, drawings, sub-folders, which
            ' differs from the order of the property declarations.
            Dim searchEnumerator As New SearchDocumentsEnumerator(obveVik.DocumentManagerMode,
                                                                  dirName,
                                                                  searchPattern,
                                                                  Me.IncludeParts.Get(context),
                                                                  Me.IncludeAssemblies.Get(context),
                                                                  Me.IncludeDrawings.Get(context),
                                                                  Me.IncludeSubFolders.Get(context))

            _enumerator.Set(context, searchEnumerator.Result.GetEnumerator())
            EnumerateNext(context, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Has the CompletionCallback signature because it is passed as the body's completion
        ''' callback; instance and output are unused. With matches a.txt and b.txt, the first call
        ''' schedules the body with a.txt and that body's completion schedules b.txt. The third call
        ''' finds MoveNext False and completes.
        ''' </summary>
        Private Sub EnumerateNext(context As NativeActivityContext,
                                  instance As ActivityInstance,
                                  output As IDictionary(Of String, Object))
            Dim enumerator = _enumerator.Get(context)
            If Not IsCancellationRequested(context) AndAlso enumerator.MoveNext Then
                Dim delegateArguments As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ' The key FileName matches FileNameDelegate.FileName, which binds the match to the
                ' body's argument.
                delegateArguments("FileName") = enumerator.Current
                context.ScheduleDelegate(ForEachFoundDocument, delegateArguments, AddressOf EnumerateNext)
            Else
                MyBase.OnCompleted(context)
            End If
        End Sub

    End Class

End Namespace
