' Reads the revision list of a drawing document and hands it to the UseRevisions delegate in a
' single call, with each revision copied into a RevisionInfo value. A non-drawing document or a
' missing handler completes the activity without reading anything. OnCompleted is the completion
' callback, so the activity ends when the handler does.
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
    <Api.ActivityGroup("Interact with Drawings")>
    <ToolboxBitmap(GetType(ForEachChildRow), "Refresh_32x32.png")>
    Public Class GetRevisions
        Inherits DocumentActivity

        ''' <summary>
        ''' Gets or sets the delegate for the drawing revisions.
        ''' </summary>
        <Browsable(False)>
        Public Property UseRevisions As RevisionsDelegate

        ''' <summary>
        ''' Executes the activity.
        ''' </summary>
        ''' <param name="context">The execution context.</param>
        Protected Overrides Sub Execute(context As NativeActivityContext)
            If Me.IsCancellationRequested(context) Then
                Return
            End If
            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If


            Dim documentReference As DocumentReference = Me.Document.Get(context)
            If documentReference Is Nothing Then
                Throw New ArgumentException("Failed to enumerate drawing sheets: Document is not set.")
            ElseIf documentReference.DocumentType <> Interfaces.Cad.DocumentType.Drawing Then
                Me.OnCompleted(context)
            ElseIf Me.UseRevisions Is Nothing OrElse Me.UseRevisions.Handler Is Nothing Then
                Me.OnCompleted(context)
            Else
                Dim ris = documentReference.Document.ReadRevisions()
                ' Select is lazy, so RevisionInfo values are built only when the handler
                ' enumerates the sequence, and built again on each further enumeration.
                Dim obveVikInfos = ris.Select(Function(r) New RevisionInfo With {.Name = r.Name, .Description = r.Description, .UserName = r.UserName, .DateCreated = r.DateCreated})

                Dim arguments As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ' The key comes from NameOf, so it matches the delegate's Revisions argument.
                arguments(NameOf(RevisionsDelegate.Revisions)) = obveVikInfos
                context.ScheduleDelegate(Me.UseRevisions, arguments, AddressOf Me.OnCompleted, Nothing)
            End If
        End Sub
    End Class
    Public Class RevisionsDelegate
        Inherits ActivityDelegate
        Public Property Revisions As DelegateInArgument(Of IEnumerable(Of RevisionInfo))
    End Class
    ''' <summary>
    ''' Used to map the revisionInfo interface to a public property. 
    ''' </summary>
    Public Structure RevisionInfo
        Public Property Name As String
        Public Property Description As String
        Public Property DateCreated As String
        Public Property UserName As String
    End Structure
End Namespace
