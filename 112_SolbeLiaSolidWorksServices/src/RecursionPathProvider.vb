Imports System.IO

''' <summary>
''' Builds candidate paths by joining each folder from a base path up to its drive root with
''' each trailing part of a document path.
''' </summary>
Public Class RecursionPathProvider

    ''' <summary>
    ''' Base folders form the outer loop, deepest first, and document suffixes form the inner
    ''' loop, shortest first. Example: "C:\A\B" with "D:\X\Y\p.sldprt" gives nine paths:
    ''' "C:\A\B\p.sldprt", "C:\A\B\Y\p.sldprt", "C:\A\B\X\Y\p.sldprt", then the same three under
    ''' "C:\A" and under "C:".
    ''' </summary>
    Public Shared Function GetPaths(ByVal basePath As String, ByVal documentPath As String) As List(Of String)

        Dim finalPaths As New List(Of String)

        Dim previousBasePath As String = String.Empty

        ' An empty string from either helper ends its loop, so each helper must return empty
        ' once after its last value.
        Do
            previousBasePath = GetNextRecursionBasePath(basePath, previousBasePath)
            If Not String.IsNullOrEmpty(previousBasePath) Then

                Dim previousSubPath As String = String.Empty
                Do
                    previousSubPath = GetNextRecursionExtensionPath(documentPath, previousSubPath)

                    If Not String.IsNullOrEmpty(previousSubPath) Then
                        finalPaths.Add(previousBasePath & Path.DirectorySeparatorChar & previousSubPath)
                    End If
                Loop Until String.IsNullOrEmpty(previousSubPath)

            End If
        Loop Until String.IsNullOrEmpty(previousBasePath)

        Return finalPaths
    End Function

    ''' <summary>
    ''' Returns the next longer suffix of basePath below its root, file name included. For
    ''' "D:\X\Y\p.sldprt" the calls give "p.sldprt", "Y\p.sldprt", "X\Y\p.sldprt", then empty.
    ''' </summary>
    Private Shared Function GetNextRecursionExtensionPath(ByVal basePath As String, ByVal previousPath As String) As String
        Dim rootFolder As String = Path.GetPathRoot(basePath)
        Dim fileFolder As String = Path.GetFileName(basePath)

        'Obtain the extension path from the base path. This is all the directories
        'from the base path minus those that are part of the root.
        Dim extensionPath As String = basePath.Substring(rootFolder.Length)

        Dim extensionPathArray() As String
        Dim extensionPathLength As Integer

        'Remove the previously obtain path from the extension path. The
        'previous path will have less directories than the initial path string.
        'The previous path starts with the 1st directory and stops at the nth
        'directory, while the extension path starts with a certain directory
        'and continue to the file name.
        If Not String.IsNullOrEmpty(previousPath) Then
            ' previousPath must be a suffix of extensionPath. This holds because the previous
            ' call made it from the same basePath.
            extensionPath = extensionPath.Remove(extensionPath.Length - previousPath.Length)
            extensionPath = extensionPath.TrimEnd(Path.DirectorySeparatorChar)
        End If

        'If the extension path is empty then we're at the last extension available from the parent folder.
        If String.IsNullOrEmpty(extensionPath) Then
            Return String.Empty
        Else

            'Split the extension path into its component directories.
            extensionPathArray = extensionPath.Split(Path.DirectorySeparatorChar)

            'Obtain the number of elements from the extension path array. This is to be used to find the
            'extension that -must- be added by the calling method.
            extensionPathLength = extensionPathArray.Count - 1

            'If the previous path is empty, meaning we want to get the first extension,
            'the no need to re-assemble from the beginning, just return the
            'last element of the extension path.
            If String.IsNullOrEmpty(previousPath) Then
                Return extensionPathArray(extensionPathLength)
            Else

                'If we're extending the previous path with the next extension, then reassemble
                'the next path from the extensionPathLength element. So, get the element of index
                'extensionPathLength and attach the extension path to it. This ensures that we
                'always return a path with the deepest directory.

                Dim nextPath As String = extensionPathArray(extensionPathLength) & Path.DirectorySeparatorChar & previousPath
                Return nextPath
            End If

        End If

    End Function

    ''' <summary>
    ''' Walks from basePath up one folder per call. For "C:\A\B" the calls give "C:\A\B",
    ''' "C:\A", then "C:" without a separator, then empty.
    ''' </summary>
    Private Shared Function GetNextRecursionBasePath(ByVal basePath As String, ByVal previousPath As String) As String
        Dim rootFolder As String = Path.GetPathRoot(basePath)
        Dim currentPath As String
        Dim results() As String

        'If the previous path equals the root folder, then we're at the end of the iteration.
        'Return an empty string to exit.
        If Not String.IsNullOrEmpty(previousPath) AndAlso previousPath.Equals(rootFolder.TrimEnd(Path.DirectorySeparatorChar)) Then
            ' The trimmed root is the value returned for the last folder, so matching it stops
            ' the walk.
            Return String.Empty
        End If

        'If we're at the first iteration then we may not have a previousPath.
        'If we have a previousPath, then this means that we've begin an iteration.
        'Trim off the root folder. We'll add it back in when we return
        'the result path.
        If Not String.IsNullOrEmpty(previousPath) Then
            If previousPath.StartsWith(rootFolder) Then
                previousPath = previousPath.Substring(rootFolder.Length)
            End If
        End If

        'Append a back slash so that Path.GetDirectoryName returns the
        'folder itself rather than its parent.
        If Not basePath.EndsWith(Path.DirectorySeparatorChar) Then
            basePath = basePath & Path.DirectorySeparatorChar
        End If
        currentPath = Path.GetDirectoryName(basePath)
        'A root base path has no directory name, so the root is the only folder.
        If currentPath Is Nothing Then
            Return rootFolder.TrimEnd(Path.DirectorySeparatorChar)
        End If

        'Trim off the root folder. We'll add it back in when we return
        'the result path.
        currentPath = currentPath.Substring(rootFolder.Length)
        currentPath = currentPath.Trim(Path.DirectorySeparatorChar)

        If Not String.IsNullOrEmpty(previousPath) Then
            results = previousPath.Split(Path.DirectorySeparatorChar)
            'The previous path would have only the directories from the current path.
            'This allows us to lose the last directory in the current path when
            'calculating the next path.
            If results.Count = 1 Then
                ' A single remaining folder means the next step is the root. It is returned
                ' trimmed so GetPaths adds exactly one separator.
                Return rootFolder.TrimEnd(Path.DirectorySeparatorChar)
            ElseIf results.Count > 0 Then
                currentPath = previousPath.Remove(previousPath.Length - results(results.Count - 1).Length).TrimEnd(Path.DirectorySeparatorChar)
            End If
        End If

        'This is the newest path, so add the root folder back to it.
        Return rootFolder & currentPath

    End Function

End Class
