Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.Activities.Expressions
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports System.Drawing
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Documents")>
    <ToolboxBitmap(GetType(SaveDocumentAs), "saveHS.png")>
    Public Class ExportDocumentAs
        Inherits DocumentActivity


        ''' <summary>
        ''' Returns or sets filename to use when exporting the document.
        ''' </summary>
        <Category("Input")>
        <Description("Specifies filename to use when exporting the document.")>
        Public Property FileName As InArgument(Of String)

        ''' <summary>
        ''' Returns or sets delegate used to compose filename when exporting the document.
        ''' </summary>
        <Browsable(False)>
        Public Property ComposeFilename As StringBuilderDelegate

        ''' <summary>
        ''' Returns or sets delegate that is invoked when the document is exported.
        ''' </summary>
        <Browsable(False)>
        Public Property OnDocumentExported As FileInfoDelegate

        ''' <summary>
        ''' Returns or sets value that represents file info for the exported document.
        ''' </summary>
        <Category("Output")>
        <Description("Returns the exported document.")>
        Public Property Result As OutArgument(Of IO.FileInfo)

        ''' <summary>
        ''' Returns or sets value that indicates whether to export active sheet only when exporting a drawing document.
        ''' </summary>
        <Category("Behavior")>
        <Description("If set to True uses exports active sheet only when exporting adrawing document.")>
        Public Property ActiveSheetOnly As New InArgument(Of Boolean)(New Literal(Of Boolean)(False))

        ''' <summary>
        ''' Returns of sets sheet filter expression for pdf export. It filters SwDoc.pdf sheets only.
        ''' </summary>
        <Category("Behavior")>
        <Description("Filter out sheets containing expression when exporting a pdf drawing document.")>
        Public Property PdfSheetFilter As New InArgument(Of String)(New Literal(Of String)(String.Empty))

        ''' <summary>
        ''' Returns of sets value to remove empty sheets
        ''' </summary>
        <Category("Behavior")>
        <Description("If set to True, excludes empty sheets.")>
        Public Property ExcludeEmptySheets As New InArgument(Of Boolean)(New Literal(Of Boolean)(False))

        ''' <summary>
        ''' Keeps the builder between Execute and FileNameComposed, because ComposeFilename may edit
        ''' it before the callback.
        ''' </summary>
        Private _fileNameBuilder As New Variable(Of Api.StringBuilder)

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_fileNameBuilder)

            If (Me.FileName Is Nothing OrElse Me.FileName.Expression Is Nothing) And
               (Me.ComposeFilename Is Nothing OrElse Me.ComposeFilename.Handler Is Nothing) Then
                metadata.AddValidationError("Please define either FileName property or ComposeFileName activity.")
            End If

        End Sub

        Protected Overloads Overrides Sub Execute(context As NativeActivityContext)

            Dim obvevik = Me.GetObveVik(context)

            ' Enabled is checked before cancellation as well as after the base Execute, so a
            ' disabled activity completes even when a cancellation is pending.
            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            If obvevik IsNot Nothing Then
                If obvevik.CancellationToken.IsCancellationRequested Then
                    Return
                End If
            End If

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            Dim document_reference = DirectCast(Me.Document.Get(context), DocumentReference)

            If document_reference Is Nothing Then
                Throw New ArgumentNullException("Document")
            End If

            'Determine target filename.
            Dim target_filename As String = If(Me.FileName Is Nothing, Nothing, Me.FileName.Get(context))
            Dim file_name_builder As New Api.StringBuilder(target_filename)
            Me._fileNameBuilder.Set(context, file_name_builder)

            'User must either specify FileName property or provide ComposeFilename implementation.
            'Check if ComposeFilename delegate is set. If it is set, use it to compose filename.
            'The default implementation of ComposeFilename method uses the value of FilenName property
            'however user can override this by setting ComposeFilename to a custom code.  
            If (Me.ComposeFilename IsNot Nothing AndAlso Me.ComposeFilename.Handler IsNot Nothing) Then

                Dim dictionary As New Dictionary(Of String, Object)
                dictionary.Add("StringBuilder", file_name_builder)

                context.ScheduleDelegate(Me.ComposeFilename, dictionary, AddressOf Me.FileNameComposed)
            Else
                'If ComposeFilename delegate is not set, take over the execution.

                FileNameComposed(context, Nothing, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' Runs either as the ComposeFilename callback or directly from Execute, with a null
        ''' activity instance and output.
        ''' </summary>
        Private Sub FileNameComposed(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))

            Dim obvevik = Me.GetObveVik(context)

            'Determine target filename.
            Dim taget_filename As String = Me._fileNameBuilder.Get(context).ToString()

            If String.IsNullOrEmpty(taget_filename) Then
                Throw New ArgumentException("Failed to save file: filename is not specified.")
            End If

            'Make sure the target directory exists.
            Dim target_directory = IO.Path.GetDirectoryName(taget_filename)

            If String.IsNullOrEmpty(target_directory) = False Then
                If IO.Directory.Exists(target_directory) = False Then
                    IO.Directory.CreateDirectory(target_directory)
                End If
            End If

            Dim document_reference = DirectCast(Me.Document.Get(context), DocumentReference)

            Dim context_service = document_reference.Document.Context.ContextService


            'Save the document.
            Dim current_filename As String = document_reference.Document.FullPath
            Dim current_file_extension As String = IO.Path.GetExtension(current_filename)

            Dim file_extension = IO.Path.GetExtension(taget_filename)

            ' A missing extension takes the source file's one. For "C:\Work\A.prt", the target
            ' "C:\Out\B" becomes "C:\Out\B.prt".
            If String.IsNullOrEmpty(file_extension) Then
                taget_filename = String.Concat(taget_filename, current_file_extension)
            End If

            document_reference.Document.OpenConnection(False)



            obvevik.ShowNotification("Started exporting document...")
            ' Document events are off only around the export call.
            obvevik.DisableDocumentEvents()
            Try

            Dim is_active = Me.ActiveSheetOnly.Get(context)
            ' file_extension was taken before any extension was appended. Only a target that
            ' itself ends in ".pdf", in any letter case, uses ExportPdf, and PdfSheetFilter and
            ' ExcludeEmptySheets matter only there.
            If file_extension.ToLowerInvariant = ".pdf" Then
                Dim sheet_filter As String = Me.PdfSheetFilter.Get(context)
                Dim exclude_empty As Boolean = Me.ExcludeEmptySheets.Get(context)
                document_reference.Document.ExportPdf(taget_filename,
                                                      is_active,
                                                      "*",
                                                      sheet_filter,
                                                      exclude_empty)
            Else
                document_reference.Document.Export(taget_filename,
                                                   is_active,
                                                   Nothing,
                                                   False,
                                                   Nothing,
                                                   False)
            End If

            Finally
            obvevik.EnableDocumentEvents()
            End Try
            obvevik.ShowNotification("Finished exporting document.")

            ' FileInfo is built from the target path, not from anything the export returns.
            Dim exported_file = New IO.FileInfo(taget_filename)
            Me.Result.Set(context, exported_file)

            ' OnCompleted runs after the handler when one is set. The "FileInfo" key must match
            ' the delegate's argument name.
            If Me.OnDocumentExported IsNot Nothing AndAlso Me.OnDocumentExported.Handler IsNot Nothing Then
                Dim dictionary As New Dictionary(Of String, Object)
                dictionary.Add("FileInfo", exported_file)

                context.ScheduleDelegate(Me.OnDocumentExported, dictionary, AddressOf Me.OnCompleted)
            Else
                Me.OnCompleted(context, activity)
            End If
        End Sub

    End Class


End Namespace
