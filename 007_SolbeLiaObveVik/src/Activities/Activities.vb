' Workflow activities that create folders, text files and XML documents, elements and attributes,
' and check whether a file exists. Each Execute first returns early if GetObveVik reports
' cancellation. It then runs the base Execute and completes at once when IsEnabled is false. The
' file-creating activities get their target name in one of two ways: from FileName directly, or by
' scheduling a ComposeFileName delegate over an Api.StringBuilder kept in an implementation
' variable, then continuing in a completion callback. Optional nested delegates produce content,
' receiving the created writer, document, element, attribute or result under named keys, and
' completion reaches OnCompleted after they finish.
Imports System.Activities
Imports System.Activities.Expressions
Imports System.IO
Imports System.Xml.Linq
Imports System.Activities.Statements
Imports System.ComponentModel
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities


#Region "String Builders"

    ''' <summary>
    ''' Makes sure a directory exists at the FolderName path and leaves an existing folder
    ''' untouched.
    ''' </summary>
    <ActivityGroup("File IO")>
    <ToolboxBitmap(GetType(CreateFolder), "Folder_32x32.png")>
    Public Class CreateFolder


        Inherits ObveVikActivityBase


        <RequiredArgument>
        <CategoryAttribute("Input")>
        <DescriptionAttribute("Name of the folder to be created.")>
        Public Property FolderName As InArgument(Of String)


        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = GetObveVik(context)
            ' When cancellation is already requested, the activity returns without calling
            ' OnCompleted and without touching the file system.
            If (cw IsNot Nothing) AndAlso (cw.IsCancellationRequested) Then
                Return
            End If


            ' The base Execute runs before IsEnabled is read, and a disabled activity still calls
            ' OnCompleted, so the enclosing workflow moves on.
            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If


            Dim folderPath As String = Me.FolderName.Get(context)
            Dim folder As New DirectoryInfo(folderPath)
            ' DirectoryInfo.Create also creates missing parent folders: when only C:\a exists,
            ' asking for C:\a\b\c creates both b and c.
            If Not folder.Exists Then
                folder.Create()
            End If

            OnCompleted(context)
        End Sub

    End Class

    ''' <summary>
    ''' Writes a text file whose name is given directly or composed by nested steps. Contents is
    ''' written first, then anything the WriteContents steps append.
    ''' </summary>
    <ActivityGroup("File IO")>
    <ToolboxBitmap(GetType(CreateTextFile), "TextDocument_32x32.png")>
    Public Class CreateTextFile

        Inherits ObveVikActivityBase

        <CategoryAttribute("Input")>
        <DescriptionAttribute("Name of the text file to create.")>
        Public Property FileName As InArgument(Of String)

        <CategoryAttribute("Input")>
        <DescriptionAttribute("Text file contents. Optional.")>
        Public Property Contents As InArgument(Of String)

        <CategoryAttribute("Input")>
        <DescriptionAttribute("Text file encoding.")>
        Public Property Encoding As InArgument(Of System.Text.Encoding)

        ''' <summary>
        ''' False replaces any existing file with the same name, and True adds the new text to its
        ''' end.
        ''' </summary>
        <CategoryAttribute("Behavior")>
        <DescriptionAttribute("If set to True, appends rows to existing file.")>
        Public Property Append As InArgument(Of Boolean) = False

        <Browsable(False)>
        Public Property ComposeFileName As StringBuilderDelegate
        <Browsable(False)>
        Public Property WriteContents As StringBuilderDelegate

        ''' <summary>
        ''' Carries the builder from Execute to OnStringBuilderCompleted, because the callback runs
        ''' later and cannot see Execute's locals. It stays Nothing when no ComposeFileName handler
        ''' is set.
        ''' </summary>
        Private _fileNameBuilder As New Variable(Of Api.StringBuilder)
        ''' <summary>
        ''' Holds the open writer while WriteContents runs, so that the completion or fault callback
        ''' can close it.
        ''' </summary>
        Private _streamWriter As New Variable(Of StreamWriterWrapper)

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)

            MyBase.CacheMetadata(metadata)

            ' Implementation variables must be declared in metadata, or the runtime rejects Get
            ' and Set on them.
            metadata.AddImplementationVariable(_fileNameBuilder)
            metadata.AddImplementationVariable(_streamWriter)

            ' Validation fails only when there is neither a FileName expression nor a
            ' ComposeFileName handler; either one alone is enough.
            If ((Me.FileName Is Nothing) OrElse Me.FileName.Expression Is Nothing) And
               ((Me.ComposeFileName Is Nothing) OrElse Me.ComposeFileName.Handler Is Nothing) Then
                metadata.AddValidationError("Please define either FileName property or ComposeFileName activity.")
            End If
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = GetObveVik(context)
            If (cw IsNot Nothing) AndAlso (cw.IsCancellationRequested) Then
                Return
            End If


            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If


            ' This second check reads the token directly and, unlike the first, completes the
            ' activity instead of just returning.
            If (cw IsNot Nothing) AndAlso (cw.CancellationToken.IsCancellationRequested) Then
                OnCompleted(context)
                Return
            End If


            ' Without a compose handler the callback is called directly with no instance or
            ' outputs. It then falls back to FileName, because the builder variable was never set
            ' in this run.
            If (Me.ComposeFileName Is Nothing) OrElse (Me.ComposeFileName.Handler Is Nothing) Then
                OnStringBuilderCompleted(context, Nothing, Nothing)
                Return
            End If

            ' The builder is constructed from the FileName value, and the callback later uses its
            ' ToString() result as the file name.
            Dim builder As New Api.StringBuilder(FileName.Get(context))
            Dim variables As New Dictionary(Of String, Object) From {{"StringBuilder", builder}}
            _fileNameBuilder.Set(context, builder)

            ' The same builder goes to the nested steps as input and into _fileNameBuilder, so the
            ' callback sees whatever those steps appended.
            context.ScheduleDelegate(Me.ComposeFileName, variables, AddressOf OnStringBuilderCompleted)

        End Sub

        Private Sub OnStringBuilderCompleted(context As NativeActivityContext, instance As ActivityInstance, result As IDictionary(Of String, Object))

            Dim builder = _fileNameBuilder.Get(context)
            Dim targetFileName As String
            If builder IsNot Nothing Then
                targetFileName = builder.ToString()
            Else
                targetFileName = Me.FileName.Get(context)
            End If
            Dim textEncoding = Me.Encoding.Get(context)
            ' With no Encoding given, the file is written as UTF-16 little-endian through
            ' Encoding.Unicode.
            If textEncoding Is Nothing Then
                textEncoding = System.Text.Encoding.Unicode
            End If


            ' Opening the writer creates or truncates the file at once, or opens it for appending
            ' when Append is True, even before any text is written.
            Dim streamWriter As New StreamWriterWrapper(targetFileName, textEncoding, Me.Append.Get(context))
            Dim value = Me.Contents.Get(context)
            If value IsNot Nothing Then
                ' If writing Contents throws, the writer is closed before rethrowing so the file
                ' handle is released. A null Contents writes nothing.
                Try
                    streamWriter.Append(value)
                Catch
                    streamWriter.Close()
                    Throw
                End Try

            End If

            ' With no WriteContents handler the file holds only Contents, and it is closed and the
            ' activity completed here.
            If Me.WriteContents Is Nothing OrElse Me.WriteContents.Handler Is Nothing Then
                streamWriter.Close()
                OnCompleted(context)
                Return
            End If

            ' The writer stays open across the nested steps and is closed when they finish or fault.
            ' The "StringBuilder" key is reused, so the nested steps write straight into the file.
            _streamWriter.Set(context, streamWriter)
            Dim variables As New Dictionary(Of String, Object) From {{"StringBuilder", streamWriter}}
            ' Unlike the other schedules, this one also passes a fault callback, because the open
            ' writer has to be closed even when a nested step throws.
            context.ScheduleDelegate(Me.WriteContents, variables, AddressOf OnContentsCompleted, AddressOf OnContentsFaulted)

        End Sub

        Private Sub OnContentsCompleted(context As NativeActivityContext, instance As ActivityInstance, result As IDictionary(Of String, Object))

            CloseStreamWriter(context)
            OnCompleted(context)

        End Sub

        Private Sub OnContentsFaulted(faultContext As NativeActivityFaultContext, propagatedException As Exception, propagatedFrom As ActivityInstance)

            ' The fault is not handled here, so it keeps propagating after the writer has been
            ' closed.
            CloseStreamWriter(faultContext)

        End Sub

        Private Sub CloseStreamWriter(context As NativeActivityContext)

            Dim writer = _streamWriter.Get(context)
            ' Clearing the variable before closing turns a repeated call into a no-op instead of a
            ' second Close on the same writer.
            If writer IsNot Nothing Then
                _streamWriter.Set(context, Nothing)
                writer.Close()
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Adapts a StreamWriter to Api.IStringBuilder, so nested steps that append to a builder write
    ''' straight into the file.
    ''' </summary>
    Public Class StreamWriterWrapper

        Implements Api.IStringBuilder

        Private _streamWriter As StreamWriter

        Public Sub New(fileName As String, encoding As System.Text.Encoding, append As Boolean)
            _streamWriter = New StreamWriter(fileName, append, encoding)
        End Sub

        Public Sub Append(value As String) Implements Api.IStringBuilder.Append
            _streamWriter.Write(value)
        End Sub

        ''' <summary>
        ''' Append writes the text as is, while this method adds the line terminator after it.
        ''' </summary>
        Public Sub AppenLine(value As String) Implements Api.IStringBuilder.AppenLine
            _streamWriter.WriteLine(value)
        End Sub

        Public Sub Close()
            ' Flush pushes any buffered text to the file before the stream is released.
            _streamWriter.Flush()
            _streamWriter.Close()
            _streamWriter.Dispose()
        End Sub

    End Class

#End Region


#Region "Xml Activities"

    ''' <summary>
    ''' Designer template that drops in a CreateXmlDocument already holding a CreateXmlElement named
    ''' Root.
    ''' </summary>
    <ActivityGroup("Xml Files")>
    Public Class CreateXmlDocumentFactory
        Implements Presentation.IActivityTemplateFactory(Of CreateXmlDocument)

        Public Function Create(target As Windows.DependencyObject, dataObject As Windows.IDataObject) As CreateXmlDocument _
            Implements Presentation.IActivityTemplateFactory(Of CreateXmlDocument).Create

            Dim activity As New CreateXmlDocument
            ' The Container expression "Document" resolves to the delegate argument named
            ' "Document" declared on the next line, so the Root element is added to the new
            ' document.
            Dim root As New CreateXmlElement With {.Name = "Root", .Container = New InArgument(Of XContainer)(New VisualBasicValue(Of XContainer)("Document"))}
            ' The Root element activity becomes the UseDocument handler, so it runs with the
            ' freshly built document.
            activity.UseDocument = New XmlDocumentDelegate With {.Document = New DelegateInArgument(Of XDocument)("Document"), .Handler = root}
            Return activity

        End Function

    End Class

    ''' <summary>
    ''' Builds an XDocument, optionally seeded with Root, lets the UseDocument steps fill it, and
    ''' saves it whenever a file name results.
    ''' </summary>
    Public Class CreateXmlDocument

        Inherits ObveVikActivityBase


        <CategoryAttribute("Input")>
        <DescriptionAttribute("Root element of the xml document. Optional.")>
        Public Property Root As InArgument(Of XElement)

        ''' <summary>
        ''' InOut, so a composed file name is written back and can be read by the caller after the
        ''' activity runs.
        ''' </summary>
        <CategoryAttribute("Input")>
        <DescriptionAttribute("File name of the created xml document.")>
        Public Property FileName As InOutArgument(Of String)

        <Browsable(False)>
        Public Property ComposeFileName As StringBuilderDelegate

        <Browsable(False)>
        Public Property UseDocument As XmlDocumentDelegate

        <CategoryAttribute("Output")>
        <DescriptionAttribute("Returns the resulting xml document.")>
        Public Property Result As OutArgument(Of XDocument)

        Private _fileNameBuilder As New Variable(Of Api.StringBuilder)

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)

            MyBase.CacheMetadata(metadata)

            metadata.AddImplementationVariable(_fileNameBuilder)

            If ((Me.FileName Is Nothing) OrElse Me.FileName.Expression Is Nothing) And
                ((Me.ComposeFileName Is Nothing) OrElse Me.ComposeFileName.Handler Is Nothing) Then
                metadata.AddValidationError("Please define either FileName property or ComposeFileName activity.")
            End If

        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = GetObveVik(context)
            If (cw IsNot Nothing) AndAlso (cw.IsCancellationRequested) Then
                Return
            End If


            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            If (cw IsNot Nothing) AndAlso (cw.CancellationToken.IsCancellationRequested) Then
                OnCompleted(context)
                Return
            End If

            If (Me.ComposeFileName Is Nothing) OrElse (Me.ComposeFileName.Handler Is Nothing) Then
                OnStringBuilderCompleted(context, Nothing, Nothing)
                Return
            End If

            ' Name composition works as in CreateTextFile: the builder starts from FileName, and
            ' the callback reads it back through _fileNameBuilder.
            Dim builder As New Api.StringBuilder(FileName.Get(context))
            Dim variables As New Dictionary(Of String, Object) From {{"StringBuilder", builder}}
            _fileNameBuilder.Set(context, builder)

            context.ScheduleDelegate(Me.ComposeFileName, variables, AddressOf OnStringBuilderCompleted)

        End Sub

        Private Sub OnStringBuilderCompleted(context As NativeActivityContext, instance As ActivityInstance, outputs As IDictionary(Of String, Object))

            Dim builder = _fileNameBuilder.Get(context)
            Dim targetFileName As String
            If builder IsNot Nothing Then
                targetFileName = builder.ToString()
            Else
                targetFileName = Me.FileName.Get(context)
            End If
            ' OnContentsCompleted reads the resolved name back from FileName, because that is its
            ' only access to it.
            Me.FileName.Set(context, targetFileName)

            Dim document As New XDocument
            ' The document is stored in Result before the nested steps run, and
            ' OnContentsCompleted takes it from there to save it.
            Me.Result.Set(context, document)
            Dim rootElement = Me.Root.Get(context)

            If rootElement IsNot Nothing Then
                ' An XDocument allows only one root element. Once Root is added here, a
                ' UseDocument step that adds another top-level element would throw.
                document.Add(rootElement)
            End If

            If (Me.UseDocument IsNot Nothing) AndAlso (Me.UseDocument.Handler IsNot Nothing) Then
                ' The key matches XmlDocumentDelegate's Document property, which is how the
                ' runtime binds the value to that delegate argument.
                Dim variables As New Dictionary(Of String, Object) From {{"Document", document}}
                context.ScheduleDelegate(Me.UseDocument, variables, AddressOf OnContentsCompleted)
            Else
                OnContentsCompleted(context, Nothing, Nothing)
            End If


        End Sub

        Private Sub OnContentsCompleted(context As NativeActivityContext,
                                 instance As ActivityInstance,
                                 outputs As IDictionary(Of String, Object))

            Dim document = Me.Result.Get(context)
            Dim targetFileName = Me.FileName.Get(context)
            ' A null or empty name skips saving, so the document is only returned through Result.
            ' XDocument.Save overwrites any existing file.
            If Not String.IsNullOrEmpty(targetFileName) Then
                document.Save(targetFileName)
            End If

            OnCompleted(context)

        End Sub

    End Class

    ''' <summary>
    ''' Each DelegateInArgument property in these delegate classes receives the value scheduled
    ''' under the key of the same name.
    ''' </summary>
    Public Class XmlDocumentDelegate

        Inherits ActivityDelegate

        Property Document As DelegateInArgument(Of XDocument)

    End Class

    Public Class XmlElementDelegate

        Inherits ActivityDelegate

        Property Element As DelegateInArgument(Of XElement)

    End Class

    ''' <summary>
    ''' Creates an element, attaches it to Container when one is given, and runs the UseElement
    ''' steps with it.
    ''' </summary>
    <ActivityGroup("Xml Files")>
    Public Class CreateXmlElement

        Inherits ObveVikActivityBase

        <RequiredArgument>
        <CategoryAttribute("Input")>
        <DescriptionAttribute("Name of the xml element to be created.")>
        Public Property Name As InArgument(Of String)

        <CategoryAttribute("Input")>
        <DescriptionAttribute("Xml namespace of the element being created. Otional.")>
        Public Property [Namespace] As InArgument(Of String)

        <Browsable(False)>
        Public Property UseElement As XmlElementDelegate

        <CategoryAttribute("Output")>
        <DescriptionAttribute("Returns the resulting xml element.")>
        Public Property Result As OutArgument(Of XElement)

        <CategoryAttribute("Input")>
        <DescriptionAttribute("Parent into which the element should be added. Optional.")>
        Public Property Container As InArgument(Of XContainer)

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = GetObveVik(context)
            If (cw IsNot Nothing) AndAlso (cw.IsCancellationRequested) Then
                Return
            End If


            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            ' A null Namespace string converts to a null XNamespace, which gives an unqualified
            ' name. For example, Namespace "urn:a" with Name "item" gives {urn:a}item.
            Dim n As XNamespace = Me.Namespace.Get(context)
            Dim elementName As XName
            If n Is Nothing Then
                elementName = Me.Name.Get(context)
            Else
                elementName = n + Me.Name.Get(context)
            End If

            Dim element As New XElement(elementName)
            Me.Result.Set(context, element)
            ' Without a Container the element stays detached and is only returned through Result.
            Dim parent = Me.Container.Get(context)
            If parent IsNot Nothing Then
                parent.Add(element)
            End If

            If (Me.UseElement IsNot Nothing) AndAlso (Me.UseElement.Handler IsNot Nothing) Then
                Dim variables As New Dictionary(Of String, Object)
                variables("Element") = element
                ' The key "Element" matches XmlElementDelegate's Element property, and completion
                ' of the nested steps goes straight to OnCompleted.
                context.ScheduleDelegate(Me.UseElement, variables, AddressOf OnCompleted)
            Else
                OnCompleted(context)
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Creates an attribute, adds it to Element when one resolves, and runs the UseAttribute steps
    ''' with it.
    ''' </summary>
    <ActivityGroup("Xml Files")>
    Public Class CreateXmlAttribute

        Inherits ObveVikActivityBase

        <CategoryAttribute("Input")>
        <DescriptionAttribute("Element into which the attribute should be added. Optional.")>
        Public Property Element As InArgument(Of XElement) = New InArgument(Of XElement)(New VisualBasicValue(Of XElement)("Element"))

        <RequiredArgument>
        <CategoryAttribute("Input")>
        <DescriptionAttribute("Name of the attribute.")>
        Public Property Name As InArgument(Of String)

        <CategoryAttribute("Input")>
        <DescriptionAttribute("Xml namespace of the attribute. Optional.")>
        Public Property [Namespace] As InArgument(Of String)

        <Browsable(False)>
        Public Property UseAttribute As XmlAttributeDelegate

        <CategoryAttribute("Input")>
        <DescriptionAttribute("Value of the attribute. Optional.")>
        Public Property Value As InArgument(Of String)

        <CategoryAttribute("Output")>
        <DescriptionAttribute("Returns the created attribute.")>
        Public Property Result As OutArgument(Of XAttribute)

        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = GetObveVik(context)
            If (cw IsNot Nothing) AndAlso (cw.IsCancellationRequested) Then
                Return
            End If


            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If


            Dim targetElement = Me.Element.Get(context)
            Dim n As XNamespace = Me.Namespace.Get(context)
            Dim attributeName As XName
            If n Is Nothing Then
                attributeName = Me.Name.Get(context)
            Else
                attributeName = n + Me.Name.Get(context)
            End If

            Dim attributeValue = Me.Value.Get(context)
            ' XAttribute rejects a null value, so a missing Value produces an empty attribute,
            ' such as name="".
            If attributeValue Is Nothing Then
                attributeValue = String.Empty
            End If

            Dim attribute As New XAttribute(attributeName, attributeValue)
            Me.Result.Set(context, attribute)
            ' Adding an attribute whose name already exists on the element throws, so duplicate
            ' attribute names fail at this step.
            If targetElement IsNot Nothing Then
                targetElement.Add(attribute)
            End If

            If (Me.UseAttribute IsNot Nothing) AndAlso (Me.UseAttribute.Handler IsNot Nothing) Then
                Dim variables As New Dictionary(Of String, Object)
                variables("Attribute") = attribute
                context.ScheduleDelegate(Me.UseAttribute, variables, AddressOf OnCompleted)
            Else
                OnCompleted(context)
            End If

        End Sub

    End Class

    Public Class XmlAttributeDelegate

        Inherits ActivityDelegate

        Property Attribute As DelegateInArgument(Of XAttribute)

    End Class


#End Region

    ''' <summary>
    ''' Shared flow for existence checks. Subclasses supply CheckIfExists, and its answer goes to
    ''' Result and to the UseResult steps.
    ''' </summary>
    Public MustInherit Class FileOrFolderExists

        Inherits ObveVikActivityBase

        <CategoryAttribute("Output")>
        <DescriptionAttribute("Returns True if the file exists.")>
        Public Property Result As OutArgument(Of Boolean)

        <RequiredArgument>
        <CategoryAttribute("Input")>
        <DescriptionAttribute("Name of the file or folder to check.")>
        Public Property Path As InArgument(Of String)

        <Browsable(False)>
        Public Property UseResult As FileOrFolderExistsDelegate

        Public MustOverride Function CheckIfExists(fileOrFolderName As String) As Boolean


        Protected Overrides Sub Execute(context As NativeActivityContext)

            Dim cw = GetObveVik(context)
            If (cw IsNot Nothing) AndAlso (cw.IsCancellationRequested) Then
                Return
            End If


            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim fileName = Me.Path.Get(context)
            ' Path is passed on unchanged, so how a null or invalid path is handled is left to the
            ' subclass.
            Dim exists = CheckIfExists(fileName)

            Me.Result.Set(context, exists)
            If (Me.UseResult Is Nothing) OrElse (Me.UseResult.Handler Is Nothing) Then
                OnCompleted(context)
            Else

                ' Result is set before scheduling, so the output argument holds the answer whether
                ' or not UseResult runs. The key matches FileOrFolderExistsDelegate's Result
                ' property.
                Dim variables As New Dictionary(Of String, Object) From {{"Result", exists}}
                context.ScheduleDelegate(UseResult, variables, AddressOf OnCompleted)

            End If


        End Sub

    End Class

    Public Class FileOrFolderExistsDelegate

        Inherits ActivityDelegate

        Property Result As DelegateInArgument(Of Boolean)

    End Class

    <ActivityGroup("File IO")>
    <ToolboxBitmap(GetType(FileExists), "Folder_32x32.png")>
    Public Class FileExists
        Inherits FileOrFolderExists


        Public Overrides Function CheckIfExists(fileOrFolderName As String) As Boolean

            ' File.Exists returns False rather than throwing for folders, null or empty paths,
            ' invalid paths and paths the caller cannot access.
            Return File.Exists(fileOrFolderName)

        End Function

    End Class

End Namespace
