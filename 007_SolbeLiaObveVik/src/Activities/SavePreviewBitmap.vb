' Writes the document's preview image to a required target path and can then pass a FileInfo for
' that file to the UseBitmapFile delegate. A missing document ends the activity quietly, but an
' empty path throws.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Documents")>
    <ToolboxBitmap(GetType(SaveDocument), "saveHS.png")>
    Public Class SavePreviewBitmap
        Inherits DocumentActivity

        ''' <summary>
        ''' Returns or sets target path of the bitmap.
        ''' </summary>
        <Category("Input")>
        <Description("Target path of the bitmap.")>
        <RequiredArgument>
        Public Property TargetPath As InArgument(Of String)

        ''' <summary>
        ''' Returns or sets delegate that is used to handle the saved bitmap.
        ''' </summary>
        <Browsable(False)>
        Public Property UseBitmapFile As FileInfoDelegate

        Protected Overloads Overrides Sub Execute(context As NativeActivityContext)

            Dim obvevik = Me.GetObveVik(context)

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

            ' Having no document, or a reference with no loaded document, is not an error here;
            ' the activity just completes.
            If document_reference Is Nothing OrElse document_reference.Document Is Nothing Then
                Me.OnCompleted(context)
                Return
            End If

            Dim target_path As String = TargetPath.Get(context)

            ' Both Nothing and "" are rejected before the document is asked to write anything.
            If String.IsNullOrEmpty(target_path) = True Then
                Throw New InvalidOperationException("Target path is not specfied.")
            End If

            document_reference.Document.SavePreviewBitmap(target_path)

            ' When no handler is attached, the activity completes right after writing the bitmap.
            If Me.UseBitmapFile Is Nothing OrElse Me.UseBitmapFile.Handler Is Nothing Then
                Me.OnCompleted(context)
                Return
            End If

            Dim dictionary As New Dictionary(Of String, Object)
            ' Uses the same "FileInfo" argument name as the export activity's callback. The
            ' FileInfo is built only from the path, not from any check that the file now exists.
            dictionary("FileInfo") = New IO.FileInfo(target_path)

            ' OnCompleted runs only after the handler finishes.
            context.ScheduleDelegate(Me.UseBitmapFile, dictionary, AddressOf Me.OnCompleted)

        End Sub

    End Class
End Namespace
