' Activity that resolves a file name and then passes the file to the ForEachRow delegate one line
' at a time. Execute either uses FileName directly or lets the ComposeFileName delegate edit a
' shared Api.StringBuilder, and both routes lead to OnStringBuilderCompleted. That method makes
' relative names absolute against the profile's directory and starts EnumerateRow. EnumerateRow
' reschedules ForEachRow after each row until the lines run out, cancellation is seen, or the
' delegate sets StopEnumeration. The reader and enumerator live in implementation variables so
' they survive between callbacks, and OnCompleted disposes the reader.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Xml
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Activities
Imports System.Activities.Expressions

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("File IO")>
<ToolboxBitmap(GetType(CreateTextFile), "TextDocument_32x32.png")>
Public Class ReadTextFile
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' Holds the builder that the ComposeFileName delegate edits, so OnStringBuilderCompleted reads
    ''' the final name from that same object.
    ''' </summary>
    Private _fileNameBuilder As New Variable(Of Api.StringBuilder)
    ''' <summary>
    ''' Kept in a workflow variable because each row is handled in a separate callback, and
    ''' EnumerateRow must resume the same enumerator.
    ''' </summary>
    Private _enumerator As New Variable(Of IEnumerator(Of String))
    ''' <summary>
    ''' Stored only so that OnCompleted can close the file when the loop ends early or normally.
    ''' </summary>
    Private _reader As New Variable(Of FileReader)

    <Category("Input"),
     Description("Name of the text file to read.")>
    Public Property FileName() As InArgument(Of String)

    <Browsable(False)>
    Public Property ComposeFileName() As StringBuilderDelegate

    <Browsable(False)>
    Public Property ForEachRow() As FileRowDelegate

    Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)
        metadata.AddImplementationVariable(_fileNameBuilder)
        metadata.AddImplementationVariable(_enumerator)
        metadata.AddImplementationVariable(_reader)
        ' The And here has the same outcome as AndAlso, because both sides are plain Boolean
        ' tests. The error is raised only when neither a FileName expression nor a ComposeFileName
        ' handler is set.
        If ((FileName Is Nothing OrElse FileName.Expression Is Nothing) And (ComposeFileName Is Nothing OrElse ComposeFileName.Handler Is Nothing)) Then
            metadata.AddValidationError("Please define either FileName property or ComposeFileName activity.")
        End If
    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim garneRiaImplementation As ObveVikImplementation = GetObveVik(context)
        If garneRiaImplementation IsNot Nothing AndAlso garneRiaImplementation.IsCancellationRequested Then
            Return
        End If
        MyBase.Execute(context)
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If
        ' Second cancellation check, on the CancellationToken. Unlike the first check, it
        ' completes the activity rather than just returning.
        If garneRiaImplementation IsNot Nothing AndAlso garneRiaImplementation.CancellationToken.IsCancellationRequested Then
            OnCompleted(context)
            Return
        End If
        ' Without a ComposeFileName handler the file named by FileName is read as it stands.
        If ComposeFileName Is Nothing OrElse ComposeFileName.Handler Is Nothing Then
            _fileNameBuilder.Set(context, New Api.StringBuilder(FileName.Get(context)))
            OnStringBuilderCompleted(context, Nothing, Nothing)
            Return
        End If
        ' The delegate receives this builder under the key "StringBuilder" and edits it in place,
        ' and OnStringBuilderCompleted later reads its text back through _fileNameBuilder.
        Dim sb As New Api.StringBuilder(FileName.Get(context))
        Dim arguments = New Dictionary(Of String, Object)
        arguments.Add("StringBuilder", sb)
        _fileNameBuilder.Set(context, sb)
        context.ScheduleDelegate(
            ComposeFileName,
            arguments,
            AddressOf OnStringBuilderCompleted)
        Return

    End Sub

    Private Sub OnStringBuilderCompleted(
        context As NativeActivityContext,
        instance As ActivityInstance,
        result As System.Collections.Generic.IDictionary(Of String, Object))

        Dim sb = _fileNameBuilder.Get(context)
        Dim fileName = sb.ToString()
        ' Example: "data.txt" has an empty directory part, so with a profile directory
        ' "C:\Profiles" it becomes "C:\Profiles\data.txt", while "C:\in\data.txt" is kept as it
        ' is. If no profile directory is found, directoryName is Nothing and VB concatenation
        ' leaves the name unchanged.
        If String.IsNullOrEmpty(Path.GetDirectoryName(fileName)) OrElse
           Not Path.IsPathRooted(fileName) Then
            Dim directoryName As String =
                CType(
                    GetObveVik(context)?.DocumentManagerMode.Application.Profile,
                    VersionedXmlDocument)?.DirectoryName
            If (Not String.IsNullOrEmpty(directoryName)) AndAlso
                (Not directoryName.EndsWith(Path.DirectorySeparatorChar)) Then

                directoryName = directoryName + Path.DirectorySeparatorChar
            End If
            fileName = directoryName + fileName
        End If
        ' Without ForEachRow the name is resolved but the file is never opened.
        If ForEachRow Is Nothing OrElse ForEachRow.Handler Is Nothing Then
            OnCompleted(context)
            Return
        End If
        Dim reader As New FileReader(fileName)
        ' The file is not opened until the first MoveNext in EnumerateRow. A missing file yields
        ' no rows, and the activity simply completes.
        _enumerator.Set(context, reader.EnumerateRows().GetEnumerator())
        _reader.Set(context, reader)

        ' Called directly with a Nothing result, so the stop check is skipped and the first row is
        ' fetched at once.
        EnumerateRow(context, Nothing, Nothing)

    End Sub

    Private Sub EnumerateRow(
        context As NativeActivityContext,
        instance As ActivityInstance,
        result As System.Collections.Generic.IDictionary(Of String, Object))

        ' result holds the ForEachRow outputs. A StopEnumeration the handler left unset arrives as
        ' Nothing and lets the loop continue, and only True stops it.
        If result IsNot Nothing Then
            Dim isToBeStopped As Nullable(Of Boolean) = result("StopEnumeration")
            If isToBeStopped.HasValue AndAlso isToBeStopped.Value Then
                OnCompleted(context)
                Return
            End If
        End If

        Dim enumerator = _enumerator.Get(context)

        ' Cancellation is checked before each row. Either cancellation or MoveNext returning False
        ' after the last line leads to OnCompleted.
        If (Not IsCancellationRequested(context)) AndAlso enumerator.MoveNext() Then
            Dim arguments = New Dictionary(Of String, Object)
            arguments("Row") = enumerator.Current
            context.ScheduleDelegate(
                ForEachRow,
                arguments,
                AddressOf EnumerateRow)
            Return
        End If

        OnCompleted(context)

    End Sub

    ''' <summary>
    ''' Base completion runs first, and then the file is closed. FileReader.Dispose closes the
    ''' StreamReader if enumeration stopped before the last line, and the Using in EnumerateRows has
    ''' already closed it otherwise.
    ''' </summary>
    Protected Overrides Sub OnCompleted(context As NativeActivityContext)
        MyBase.OnCompleted(context)

        Dim reader = _reader.Get(context)
        If reader IsNot Nothing Then
            reader.Dispose()
            _reader.Set(context, Nothing)
        End If

    End Sub

End Class

#Region "!Delegates"

''' <summary>
''' Row carries the current line into the handler, and setting StopEnumeration to True ends the loop
''' before the next row.
''' </summary>
Public Class FileRowDelegate
    Inherits ActivityDelegate

    Public Property Row As DelegateInArgument(Of String)

    Public Property StopEnumeration() As DelegateOutArgument(Of Nullable(Of Boolean))

End Class

#End Region

End Namespace
