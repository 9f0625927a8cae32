' Activity that reads a key/value settings file into a Dictionary(Of String, String) returned
' through Settings. The file name is resolved as in ReadTextFile: FileName is used directly or
' edited by ComposeFileName through a shared Api.StringBuilder, and OnStringBuilderCompleted makes
' relative names absolute against the profile directory. Every line is then read synchronously in
' that callback and split on Separator. A malformed row, a blank key or a repeated key throws, so
' the output is set only for a fully valid file.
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
Public Class ReadTextFileSettings
    Inherits ObveVikActivityBase

    ''' <summary>
    ''' Holds the builder that ComposeFileName edits, so OnStringBuilderCompleted reads the final
    ''' name from the same object.
    ''' </summary>
    Private _fileNameBuilder As New Variable(Of Api.StringBuilder)
    Private _enumerator As New Variable(Of IEnumerator(Of String))
    Private _reader As New Variable(Of FileReader)

    <Category("Input"),
     Description("Name of the text file to read.")>
    Public Property FileName() As InArgument(Of String)

    <Category("Input"),
     Description("Separator.")>
    Public Property Separator() As InArgument(Of String)

    <Browsable(False)>
    Public Property ComposeFileName() As StringBuilderDelegate

    <Category("Output"),
     Description("Settings")>
    Public Property Settings() As OutArgument(Of Dictionary(Of String, String))

    Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)
        metadata.AddImplementationVariable(_fileNameBuilder)
        metadata.AddImplementationVariable(_enumerator)
        metadata.AddImplementationVariable(_reader)
        ' Both sides are plain Boolean tests, so And behaves like AndAlso. The error is raised
        ' only when neither a FileName expression nor a ComposeFileName handler is present.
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
        ' Second check, on the CancellationToken. It completes the activity instead of only
        ' returning.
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
        ' Passed to the delegate under the key "StringBuilder" and edited in place, then read back
        ' through _fileNameBuilder once the delegate completes.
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
        ' Example: "app.cfg" with profile directory "D:\Prof" becomes "D:\Prof\app.cfg", and a
        ' rooted "D:\x\app.cfg" is kept. With no profile directory, Nothing concatenates as an
        ' empty string and the name stays relative.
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
        Dim settingsSeparator = Me.Separator.Get(context)
        ' Checked after the name is resolved but before the file is opened. An empty or Nothing
        ' separator throws.
        If String.IsNullOrEmpty(settingsSeparator) Then
            Throw New InvalidOperationException("Settings separator is not set")
        End If
        Dim reader As New FileReader(fileName)
        Dim settings As New Dictionary(Of String, String)
        ' EnumerateRows opens the file lazily, so a missing file gives no rows and Settings
        ' becomes an empty dictionary. If a row throws, For Each disposes the enumerator, and the
        ' Using inside EnumerateRows closes the file.
        For Each settingRow In reader.EnumerateRows
            ' Example with separator "=": "a=b" gives "a" and "b", and "a=b=c" gives three parts
            ' and throws. A line without "=", including an empty line, gives one part and throws.
            ' StringSplitOptions.None keeps empty parts, so "a=" is accepted with an empty value.
            Dim parts = settingRow.Split({settingsSeparator}, StringSplitOptions.None)
            If parts.Count <> 2 Then
                Throw New InvalidOperationException(
                    String.Format(
                        "Row '{0}' does not contain exactly two values separaed by '{1}'",
                        settingRow,
                        settingsSeparator))
            End If
            Dim keyPart = parts(0)
            Dim valuePart = parts(1)
            ' Keys are not trimmed, so " a" and "a" are different keys, but a key that is only
            ' whitespace is rejected.
            If String.IsNullOrWhiteSpace(keyPart) Then
                Throw New InvalidOperationException(
                    String.Format(
                        "Row '{0}' setting key part '{1}' is empty or whitespace",
                        settingRow,
                        keyPart))
            End If
            ' The default comparer is case-sensitive, so "Key" and "key" count as two separate
            ' settings.
            If settings.ContainsKey(keyPart) Then
                Throw New InvalidOperationException(
                    String.Format(
                        "Row '{0}' setting key part '{1}' is defined multiple times in settings file",
                        settingRow,
                        keyPart))
            End If
            settings.Add(keyPart, valuePart)
        Next
        ' Assigned only after every row has passed validation, so a thrown error leaves the output
        ' unset.
        Me.Settings.Set(context, settings)
        OnCompleted(context)
    End Sub

    ''' <summary>
    ''' Base completion comes first, and then any stored reader is disposed and cleared so that it
    ''' is not closed twice.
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

End Namespace
