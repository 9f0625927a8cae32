' Saves a document under a new file name, by Save As or Save As Copy, and can also carry along the
' drawing that shares the source document's base name; then it hands the saved references to an
' optional callback. Execute puts the FileName value into a builder held in an implementation
' variable. If a ComposeFilename handler exists, it is scheduled with that builder and
' FileNameComposed runs as its completion callback; otherwise FileNameComposed is called directly.
' FileNameComposed reads the builder's final text, so any changes the delegate made decide the
' target path. DocumentSavedDelegate declares the two arguments that OnDocumentSaved receives.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports System.Drawing
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports System.IO
Imports System.Threading

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Documents")>
    <ToolboxBitmap(GetType(SaveDocumentAs), "saveHS.png")>
    Public Class SaveDocumentAs
        Inherits DocumentActivity

        ''' <summary>
        ''' Returns or sets value that indicates whether this activity should include 
        ''' referenced drawing document when the document is saved.
        ''' </summary>
        <Category("Behavior")>
        <Description("If set to True includes referenced drawing when saving the document.")>
        Public Property IncludeDrawing As Boolean

        ''' <summary>
        ''' Returns or sets filename to use when saving the document.
        ''' </summary>
        <Category("Input")>
        <Description("Specifies filename to use when saving the document.")>
        Public Property FileName As InArgument(Of String)

        ''' <summary>
        ''' Returns or sets value that indicates whether this activity should use
        ''' Save As method or Save as Copy when saving documents.
        ''' </summary>
        <Category("Behavior")>
        <Description("If set to True uses Save as Copy instead of regular Save As method.")>
        Public Property SaveAsCopy As Boolean

        ''' <summary>
        ''' Returns or sets delegate used to compose filename when saving the document.
        ''' </summary>
        <Browsable(False)>
        Public Property ComposeFilename As StringBuilderDelegate

        ''' <summary>
        ''' Returns or sets delegate that is invoked when new document is saved.
        ''' </summary>
        <Browsable(False)>
        Public Property OnDocumentSaved As DocumentSavedDelegate

        ''' <summary>
        ''' Carries the builder from Execute to FileNameComposed, which may run in a later turn
        ''' after the ComposeFilename delegate completes, so a plain local would not survive.
        ''' </summary>
        Private _fileNameBuilder As New Variable(Of Api.StringBuilder)

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            ' The variable must be registered here, or the Set and Get calls on it through the
            ' context fail at run time.
            metadata.AddImplementationVariable(_fileNameBuilder)

            ' Checked at design time on the expressions, not on values: with FileName empty and no
            ' ComposeFilename handler, the workflow does not validate. A FileName expression that
            ' evaluates to an empty string still passes this check and is caught later in
            ' FileNameComposed.
            If (Me.FileName Is Nothing OrElse Me.FileName.Expression Is Nothing) And
               (Me.ComposeFilename Is Nothing OrElse Me.ComposeFilename.Handler Is Nothing) Then
                metadata.AddValidationError("Please define either FileName property or ComposeFileName activity.")
            End If

        End Sub

        Protected Overloads Overrides Sub Execute(context As NativeActivityContext)

            Dim obvevik = Me.GetObveVik(context)

            ' On cancellation the method returns before the base Execute and without calling
            ' OnCompleted, so OnDocumentSaved never runs.
            If obvevik IsNot Nothing Then
                If obvevik.CancellationToken.IsCancellationRequested Then
                    Return
                End If
            End If

            ' IsEnabled is read only after the base Execute, so the disabled path still goes
            ' through the base class step.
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
            Dim target_filename As String = Me.FileName.Get(context)
            ' The builder may start from Nothing when only ComposeFilename is used; the delegate
            ' is then expected to write the whole name into it.
            Dim file_name_builder As New Api.StringBuilder(target_filename)
            Me._fileNameBuilder.Set(context, file_name_builder)

            'User must either specify FileName property or provide ComposeFilename implementation.
            'Check if ComposeFilename delegate is set. If it is set, use it to compose filename.
            'The default implementation of ComposeFilename method uses the value of FilenName property
            'however user can override this by setting ComposeFilename to a custom code.  
            If (Me.ComposeFilename IsNot Nothing AndAlso Me.ComposeFilename.Handler IsNot Nothing) Then

                ' The key must equal the argument name declared on the StringBuilderDelegate,
                ' because ScheduleDelegate binds dictionary entries to delegate arguments by name.
                Dim dictionary As New Dictionary(Of String, Object)
                dictionary.Add("StringBuilder", file_name_builder)

                ' FileNameComposed is the completion callback, so the save happens only after the
                ' delegate finishes editing the builder.
                context.ScheduleDelegate(Me.ComposeFilename, dictionary, AddressOf Me.FileNameComposed)
            Else
                'If ComposeFilename delegate is not set, take over the execution.

                FileNameComposed(context, Nothing, Nothing)
            End If

        End Sub

        ''' <summary>
        ''' The signature matches a workflow completion callback. On the direct path, activity and
        ''' output are Nothing, and that Nothing is what reaches OnCompleted at the end.
        ''' </summary>
        Private Sub FileNameComposed(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))

            Dim obvevik = Me.GetObveVik(context)

            'Determine target filename.
            Dim taget_filename As String = Me._fileNameBuilder.Get(context).ToString()

            ' Example: FileName is blank and the delegate appends nothing, so the text is empty
            ' and the save stops here before any folder or file is touched.
            If String.IsNullOrEmpty(taget_filename) Then
                Throw New ArgumentException("Failed to save file: filename is not specified.")
            End If

            'Make sure the target directory exists.
            Dim target_directory = IO.Path.GetDirectoryName(taget_filename)

            ' A bare name such as "Copy" has no directory part, so no folder is created and the
            ' path is taken relative to the current directory.
            If String.IsNullOrEmpty(target_directory) = False Then
                If IO.Directory.Exists(target_directory) = False Then
                    IO.Directory.CreateDirectory(target_directory)
                End If
            End If

            Dim document_reference = DirectCast(Me.Document.Get(context), DocumentReference)

            ' Kept for the drawing step, which uses it to get the drawing extension and to test
            ' whether the drawing exists.
            Dim context_service = document_reference.Document.Context.ContextService

            'Save the document.
            Dim current_filename As String = document_reference.Document.FullPath
            ' The source path is captured before saving, because after Save As the same reference
            ' may report the new path, and the drawing step still needs the old one.
            Dim current_file_extension As String = IO.Path.GetExtension(current_filename)

            Dim file_extension = IO.Path.GetExtension(taget_filename)

            ' Example: source "C:\Src\A.abc" and target "C:\Out\B" give the target "C:\Out\B.abc".
            ' A target that already has any extension is kept as typed.
            If String.IsNullOrEmpty(file_extension) Then
                taget_filename = String.Concat(taget_filename, current_file_extension)
            End If

            ' The connection is opened once here, before either save path runs.
            document_reference.Document.OpenConnection(False)

            Dim saved_document As DocumentReference = Nothing

            ' With Save As Copy, the returned copy object is disposed at once by the empty Using
            ' block. A fresh reference to the target file is then fetched and read, so the
            ' callback receives the new file. The plain Save As branch reuses the existing
            ' reference instead.
            If Me.SaveAsCopy Then
                Using New_Document = document_reference.Document.SaveAsCopy(taget_filename)

                End Using
                Dim new_document_reference As DocumentReference = obvevik.DocumentManagerMode.DocumentReferences.GetReference(taget_filename, Nothing, Nothing, False)

                new_document_reference.Read(Nothing, False)
                saved_document = new_document_reference

            Else


                document_reference.SaveAs(taget_filename)
                saved_document = document_reference

            End If


            'Save drawing.
            Dim drawing_document_reference As DocumentReference = Nothing

            ' Runs only when IncludeDrawing is True and the saved document is not itself a
            ' drawing. Otherwise the DrawingDocument value passed on stays Nothing.
            If document_reference.DocumentType <> DocumentType.Drawing And
               Me.IncludeDrawing = True Then
                Dim drawing_file_extension = context_service.GetFileExtension(DocumentType.Drawing)
                ' The drawing is looked up next to the source file, not the target. Example: with
                ' a drawing extension ".drw", "C:\Src\A.abc" gives "C:\Src\A.drw".
                Dim drawing_filename As String = Path.ChangeExtension(current_filename, drawing_file_extension)

                ' If no such drawing exists, nothing more happens and the callback gets Nothing
                ' for the drawing.
                If context_service.DocumentExists(drawing_filename) Then

                    Dim drawing_reference As SolbeLia.ObveVik.DocumentReference = obvevik.DocumentManagerMode.DocumentReferences.GetReference(drawing_filename, Nothing, Nothing, False)

                    drawing_reference.Read(Nothing, False)

                    Dim bom_row = New SolbeLia.ObveVik.BomRow(obvevik.DocumentManagerMode, drawing_reference, Nothing)

                    'SaveAs Drawing first to temp location since Assembly with tons of parts is
                    'slow to open after save.
                    Dim temp_drw = Path.GetTempPath & Path.GetRandomFileName & drawing_file_extension

                    ' The destination drawing takes the target's folder and base name. Example:
                    ' target "C:\Out\B.abc" gives "C:\Out\B.drw".
                    Dim drawing_file_name = Path.GetFileNameWithoutExtension(taget_filename)

                    drawing_file_name &= drawing_file_extension

                    Dim drawing_folder = Path.GetDirectoryName(taget_filename)

                    drawing_folder &= Path.DirectorySeparatorChar

                    drawing_folder &= drawing_file_name

                    ' The copy is read and connected before its reference is changed. The
                    ' reference swap must come before Save, so that the file written to the temp
                    ' path points at the new model path instead of the old one.
                    Using saved_drawing = drawing_reference.Document.SaveAsCopy(temp_drw)
                        saved_drawing.Read(CancellationToken.None)
                        saved_drawing.OpenConnection(False)

                        saved_drawing.ReplaceReferencedDocument(current_filename, taget_filename)

                        saved_drawing.Save()

                        saved_drawing.Close()
                    End Using

                    ' File.Move throws when the destination already exists, so an existing drawing
                    ' there is deleted first. Nothing is moved if the temp copy was not written.
                    If File.Exists(temp_drw) Then
                        If File.Exists(drawing_folder) Then
                            File.Delete(drawing_folder)
                        End If
                        File.Move(temp_drw, drawing_folder)
                    End If

                    ' The moved drawing is looked up and read so the callback gets a reference at
                    ' its final location.
                    Dim saved_drawing_document_reference As DocumentReference = obvevik.DocumentManagerMode.DocumentReferences.GetReference(drawing_folder, Nothing, Nothing, False)

                    saved_drawing_document_reference.Read(Nothing, False)

                    drawing_document_reference = saved_drawing_document_reference


                End If
            End If

            ' The dictionary keys match the DocumentSavedDelegate property names, which is how
            ' both references reach the handler. OnCompleted then runs once the handler finishes.
            If Me.OnDocumentSaved IsNot Nothing AndAlso Me.OnDocumentSaved.Handler IsNot Nothing Then
                Dim dictionary As New Dictionary(Of String, Object)
                dictionary.Add("Document", saved_document)
                dictionary.Add("DrawingDocument", drawing_document_reference)

                context.ScheduleDelegate(Me.OnDocumentSaved, dictionary, AddressOf Me.OnCompleted)
            Else
                Me.OnCompleted(context, activity)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The names Document and DrawingDocument are bound by name to the keys that FileNameComposed
    ''' adds, so renaming either property breaks that binding.
    ''' </summary>
    Public Class DocumentSavedDelegate
        Inherits ActivityDelegate

        Public Property Document As DelegateInArgument(Of Api.IDocument)
        Public Property DrawingDocument As DelegateInArgument(Of Api.IDocument)
    End Class
End Namespace
