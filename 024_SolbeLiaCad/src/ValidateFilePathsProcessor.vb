' Checks, for every checked component in FlattenedComponents, that its proposed new directory and
' file name are usable and that no component referring to another document proposes the same full
' path. Each failed check adds one exception to Exceptions and marks both the component and the
' processor Failed; otherwise the processor keeps the Successful result set in Initialize. The
' proposals are read through CopyModelStructureProcessor, and a proposal that was never set counts
' as invalid.
Imports System.IO

<ComponentProcessor()>
Public Class ValidateFilePathsProcessor
    Inherits ComponentProcessor

#Region "Private Fields"

    Private _flattened As ComponentCollection
    Private _processedDocuments As New List(Of String)

    Private Const ProcessorDescription As String = "Validate file paths processor"

    Private _exceptions As New List(Of Exception)

#End Region

    Public Property FlattenedComponents As ComponentCollection
        Get
            Return _flattened
        End Get
        Set(value As ComponentCollection)
            _flattened = value
        End Set
    End Property

    Public Sub New()
        MyBase.New(GetType(ValidateFilePathsProcessor))
        Me.Description = ProcessorDescription

    End Sub

    Public Sub New(source As XElement)
        MyBase.New(source)
        Me.Description = ProcessorDescription

    End Sub

    Protected Overrides Sub Initialize()

        MyBase.Initialize()

        ComponentProcessor.SetResult(Me, ComponentProcessorResult.Succesful)

        ' Clear empties the old list before a new one replaces it. A caller still holding the
        ' previous Exceptions list sees it emptied, and later exceptions are not added to it.
        _exceptions.Clear()
        _exceptions = New List(Of Exception)

        _processedDocuments.Clear()
        _processedDocuments = New List(Of String)

    End Sub

    ''' <summary>
    ''' Fails on an empty proposal, on any character from Path.GetInvalidPathChars, or on any of / *
    ''' ? &lt; &gt; | other than the platform's directory separator. On Windows, "C:\Out\A*B" fails
    ''' on "*" and "C:/Out" fails on "/", while ":" is allowed, so drive letters pass.
    ''' </summary>
    Private Function IsProposedDirectoryValid(c As Component) As Boolean
        Dim newFolderName As String = CopyModelStructureProcessor.GetProposedNewDirectoryName(c.Data)

        ' check for empty folder
        If String.IsNullOrEmpty(newFolderName) Then
            Return False
        End If

        ' Create an array of characters that are not allowed in folder paths
        Dim invalidPathChars As Char() = System.IO.Path.GetInvalidPathChars()

        ' Create an array of characters that are not allowed in file names
        Dim invalidFileNameChars As Char() = {"/"c, "*"c, "?"c, "<"c, ">"c, "|"c}

        ' Check if the new folder path contains any invalid characters
        If newFolderName.IndexOfAny(invalidPathChars) >= 0 Then
            Return False
        End If

        ' Check if the new folder path contains any invalid characters; the platform's own
        ' separator, "/" under Mono on Linux, only divides the folders
        If newFolderName.IndexOfAny(invalidFileNameChars.Except({Path.DirectorySeparatorChar}).ToArray()) >= 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The invalid file-name characters include the directory separator, so a name such as
    ''' "Sub\Part1.dat" fails on Windows; an empty name fails too.
    ''' </summary>
    Private Function IsProposedFileNameValid(c As Component) As Boolean
        Dim newFileName As String = CopyModelStructureProcessor.GetProposedNewFileName(c.Data)

        ' check for empty file name
        If String.IsNullOrEmpty(newFileName) Then
            Return False
        End If

        ' Check if name contains any invalid characters
        If newFileName.IndexOfAny(Path.GetInvalidFileNameChars) >= 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Compares c's proposed full path with that of every other component in FlattenedComponents,
    ''' whether checked or not. Components whose referenced document has the same path, compared
    ''' ordinally and with case, are skipped. The proposed paths themselves are compared without
    ''' case, so "C:\Out" with "Part1.dat" clashes with "c:\out" with "PART1.DAT". Each clashing
    ''' component is marked Failed here as well, even when it is not checked.
    ''' </summary>
    Private Function IsProposedFileNameUnique(c As Component) As Boolean

        Dim dir1 As String = CopyModelStructureProcessor.GetProposedNewDirectoryName(c.Data)
        Dim name1 As String = CopyModelStructureProcessor.GetProposedNewFileName(c.Data)

        Dim fullPath1 As String = dir1 & IO.Path.DirectorySeparatorChar & name1

        Dim unique As Boolean = True

        For Each ccc As Component In FlattenedComponents

            If Not ccc Is c Then

                If Not String.Equals(ccc.ReferencedDocument.FullPath, c.ReferencedDocument.FullPath) Then
                    Dim dir2 As String = CopyModelStructureProcessor.GetProposedNewDirectoryName(ccc.Data)
                    Dim name2 As String = CopyModelStructureProcessor.GetProposedNewFileName(ccc.Data)

                    Dim fullPath2 As String = dir2 & IO.Path.DirectorySeparatorChar & name2

                    If String.Equals(fullPath1, fullPath2, StringComparison.InvariantCultureIgnoreCase) Then
                        ComponentProcessor.SetResult(ccc.Data, ComponentProcessorResult.Failed)
                        unique = False
                    End If

                End If

            End If

        Next

        Return unique

    End Function

    Public ReadOnly Property Exceptions As List(Of Exception)
        Get
            Return _exceptions
        End Get
    End Property

    Protected Overrides Sub Terminate()

        For Each c As Component In FlattenedComponents
            If ComponentProcessor.GetIsChecked(c.Data) Then
                ' fileNameIsValid holds the directory check and directoryNameIsValid the file-name
                ' check; each message below matches the check its variable actually holds. All
                ' three checks run, so one component can add up to three exceptions.
                Dim fileNameIsUnique As Boolean = IsProposedFileNameUnique(c)
                Dim fileNameIsValid As Boolean = IsProposedDirectoryValid(c)
                Dim directoryNameIsValid As Boolean = IsProposedFileNameValid(c)

                If Not fileNameIsUnique Then
                    Dim msg As String = String.Format("File name is not unique for component: {0}", c.Title)
                    ' For a clashing pair of checked components, each one adds its own exception
                    ' when its turn in the loop comes.
                    Me.Exceptions.Add(New FileNameNotUniqueException(msg, c))
                End If
                If Not fileNameIsValid Then
                    Dim msg As String = String.Format("New directory name is not valid for component: {0}", c.Title)
                    Me.Exceptions.Add(New NewDirectoryNameNotValidException(msg, c))
                End If
                If Not directoryNameIsValid Then
                    Dim msg As String = String.Format("New file name is not valid for component: {0}", c.Title)
                    Me.Exceptions.Add(New NewFileNameNotValidException(msg, c))
                End If

                If Not fileNameIsUnique Or Not fileNameIsValid Or Not directoryNameIsValid Then
                    ComponentProcessor.SetResult(c.Data, ComponentProcessorResult.Failed)
                    ComponentProcessor.SetResult(Me, ComponentProcessorResult.Failed)
                End If

            End If

        Next

        MyBase.Terminate()

    End Sub

    Protected Overrides Function ShouldPostProcessComponent(component As Component) As Boolean
        Return False
    End Function

    Protected Overrides Function ShouldPreProcessComponent(component As Component) As Boolean
        Return False
    End Function

End Class
