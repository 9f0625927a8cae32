' Hands out sequential numbers kept in an XML counter file. ActualFileName resolves the stored
' path against DefaultDirectory. GetNextNumber and GetNumbers then open that file for reading and
' writing, let CounterDocument find the counter named by CounterRef and advance it, and overwrite
' the file with the updated document before returning the formatted value. NumberFormat from the
' base class, when set, takes precedence over the document's own formatting.
Imports System.Xml.Linq
Imports System.IO

Public Class XmlNumberGenerator : Inherits NumberGeneratorBase

    Private ReadOnly _fileInfo As FileInfo
    Private ReadOnly _counterRef As String
    Private ReadOnly _defaultDirectory As String

    Public Sub New(fileInfo As FileInfo, _
                   counterRef As String, _
                   defaultDirectoryName As String)

        Me._fileInfo = fileInfo
        Me._defaultDirectory = defaultDirectoryName
        Me._counterRef = counterRef

    End Sub

    ''' <summary>
    ''' From a profile's XmlNumberGenerator element: FileName (relative to defaultDirectoryName unless
    ''' rooted) and CounterRef.
    ''' </summary>
    Public Sub New(source As XElement, defaultDirectoryName As String)
        ' A rooted FileName, or an empty default directory, keeps the name as given. Otherwise it
        ' is combined, so "a.xml" with "C:\Counters" becomes "C:\Counters\a.xml".
        Me.New(New FileInfo(If(Path.IsPathRooted(source.@FileName) OrElse String.IsNullOrEmpty(defaultDirectoryName), source.@FileName, Path.Combine(defaultDirectoryName, source.@FileName))),
               source.@CounterRef, defaultDirectoryName)
    End Sub

    Public ReadOnly Property FileInfo() As FileInfo
        Get
            Return Me._fileInfo
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return Me._fileInfo.FullName
        End Get
    End Property

    Public ReadOnly Property CounterRef() As String
        Get
            Return Me._counterRef
        End Get
    End Property

    Public ReadOnly Property DefaultDirectory() As String
        Get
            Return Me._defaultDirectory
        End Get
    End Property


    Public ReadOnly Property ActualFileName() As String
        Get
            ' ToString gives the path as it was passed to FileInfo, while FullName is already made
            ' absolute against the working directory. The relative check therefore tests the given
            ' form.
            Dim givenFileName As String = Me._fileInfo.ToString()
            Dim resolvedFileName As String = Me.FileName

            ' A relative name is joined to DefaultDirectory, adding a separator only when
            ' missing. For example "C:\Counters" and "a.xml" give "C:\Counters\a.xml". Without a
            ' DefaultDirectory the name stays rooted against the working directory.
            If (Not String.IsNullOrEmpty(givenFileName)) AndAlso Not IO.Path.IsPathRooted(givenFileName) AndAlso Not String.IsNullOrEmpty(Me._defaultDirectory) Then
                '     It is a relative path
                resolvedFileName = Me._defaultDirectory
                If (Not Me._defaultDirectory.EndsWith(IO.Path.DirectorySeparatorChar)) Then resolvedFileName &= IO.Path.DirectorySeparatorChar
                resolvedFileName &= givenFileName
            End If

            Return resolvedFileName
        End Get
    End Property


    Public Overrides Function GetNextNumber() As String

        Dim filled As String = String.Empty

        'open file at document
        If Not File.Exists(Me.ActualFileName) Then
            Dim builder As New System.Text.StringBuilder
            builder.AppendLine("Counter file for number generator not found:")
            builder.AppendLine()
            builder.AppendLine(Me.ActualFileName)
            builder.AppendLine()
            builder.AppendLine("Please use the profile editor to verify the number generator settings are correct.")
            Throw New SolbeLia.Interfaces.Application.UserFriendlyException(builder.ToString())
        End If

        Dim counterDoc As CounterDocument
        ' The file stays open from the read through the rewrite. This constructor lets other
        ' handles read it meanwhile but not write it.
        Using fileStream As New IO.FileStream(Me.ActualFileName, FileMode.Open, FileAccess.ReadWrite)
            'create counter from document
            counterDoc = CounterDocument.LoadFromStream(fileStream, Me.CounterRef)

            'increment counter
            counterDoc.IncrementByOne()

            'save increment to xml document
            Dim doc As XDocument = counterDoc.Document
            Dim docValue As String = doc.ToString()
            ' Truncation keeps a shorter document from leaving old bytes at the end, and it moves
            ' the position back to 0 for the writer.
            fileStream.SetLength(0)
            ' Disposing the writer flushes it and closes fileStream. Formatting afterwards uses
            ' only counterDoc.
            Using stream As New IO.StreamWriter(fileStream)
                stream.Write(docValue)
            End Using

            'return
            If (Me.NumberFormat Is Nothing) Then
                ' The document's own FormattedValue applies when no NumberFormat is set.
                filled = counterDoc.FormattedValue(counterDoc.CurrentValue)
            Else
                filled = Me.NumberFormat.GetFormattedValue(counterDoc.CurrentValue)
            End If

        End Using

        Return filled
    End Function

    Public Overrides Function GetNumbers(count As Integer) As IEnumerable(Of String)

        Dim filled As String = String.Empty

        'open file at document
        If Not File.Exists(Me.ActualFileName) Then
            Dim builder As New System.Text.StringBuilder
            builder.AppendLine("Counter file for number generator not found:")
            builder.AppendLine()
            builder.AppendLine(Me.ActualFileName)
            builder.AppendLine()
            builder.AppendLine("Please use the profile editor to verify the number generator settings are correct.")
            Throw New SolbeLia.Interfaces.Application.UserFriendlyException(builder.ToString())
        End If

        Dim counterDoc As CounterDocument
        Dim increments As IEnumerable(Of Integer)
        Using fileStream As New IO.FileStream(Me.ActualFileName, FileMode.Open, FileAccess.ReadWrite)
            'create counter from document
            counterDoc = CounterDocument.LoadFromStream(fileStream, Me.CounterRef)

            'increment counter
            increments = counterDoc.IncrementBy(count)

            'save increment to xml document
            Dim doc As XDocument = counterDoc.Document
            Dim docValue As String = doc.ToString()
            fileStream.SetLength(0)
            Using stream As New IO.StreamWriter(fileStream)
                stream.Write(docValue)
            End Using

            'return
            If (Me.NumberFormat Is Nothing) Then
                ' Both Select queries are deferred, so the formatting runs only when the caller
                ' enumerates the result, after the file is closed.
                Return (From increment As Integer In increments Select counterDoc.FormattedValue(increment))
            Else
                Return (From increment As Integer In increments Select Me.NumberFormat.GetFormattedValue(increment))
            End If

        End Using

    End Function
End Class
