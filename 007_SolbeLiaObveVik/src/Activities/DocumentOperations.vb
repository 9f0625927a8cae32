' Provides workflow activities that act on a CAD document, plus one that supplies the active
' document to a nested body. The three view activities share DocumentActivity, whose Document
' argument by default resolves the in-scope name Document. Each one runs the base step, completes
' at once when disabled, rejects a missing document and then forwards a single call to the
' underlying document. UsingActiveDocument finds the active document either through a given CAD
' session or through the document manager, and reads it. It then schedules its DocumentDelegate
' with that document under the key Document, completing only after the body finishes.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Documents")>
    Public Class ZoomToFit
        Inherits DocumentActivity

        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim documentReference As DocumentReference = Document.Get(context)
            If documentReference Is Nothing Then
                Throw New ArgumentNullException("Document", "Document is not set.")
            End If

            documentReference.Document.ZoomToFit()

            OnCompleted(context)
        End Sub
    End Class

    <ActivityGroup("Interact with Documents")>
    Public Class ShowNamedView
        Inherits DocumentActivity

        <RequiredArgument>
        <Category("Input")>
        <Description("Name of the named view to show.")>
        Public Property ViewName As InArgument(Of String)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim documentReference As DocumentReference = Document.Get(context)
            If documentReference Is Nothing Then
                Throw New ArgumentNullException("Document", "Document is not set.")
            End If

            documentReference.Document.ShowNamedView(ViewName.Get(context))

            OnCompleted(context)
        End Sub
    End Class

    <ActivityGroup("Interact with Documents")>
    Public Class ShowDefaultView
        Inherits DocumentActivity

        <RequiredArgument>
        <Category("Input")>
        <Description("Default view to show.")>
        Public Property View As DefaultView = DefaultView.Isometric

        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            Dim documentReference As DocumentReference = Document.Get(context)
            If documentReference Is Nothing Then
                Throw New ArgumentNullException("Document", "Document is not set.")
            End If

            documentReference.Document.ShowDefaultView(View)

            OnCompleted(context)
        End Sub
    End Class

    <ActivityGroup("Interact with Documents")>
    Public Class UsingActiveDocument
        Inherits ObveVikActivityBase

        <Category("Input")>
        <Description("Cad session whose active document to get.")>
        Public Property CadSession As InArgument(Of ICadSession)

        <Category("Output")>
        <Description("Returns the active document.")>
        Public Property UseDocument As DocumentDelegate
        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim obveVik = GetObveVik(context)

            ' A cancelled run returns here before MyBase.Execute runs and without calling
            ' OnCompleted.
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If

            ' Also completes without running the body when obvevik is unavailable.
            If obveVik Is Nothing OrElse obveVik.IsCancellationRequested Then
                OnCompleted(context)
                Return
            End If

            ' With no body attached there is nothing to run, so the activity completes without
            ' looking up a document.
            If UseDocument Is Nothing Then
                OnCompleted(context)
                Return
            End If

            Dim cadSessionValue = CadSession.Get(context)

            ' Get active document from Cad Session or
            ' read the active document from obvevik 
            ' if no cad session was given
            Dim documentReference As DocumentReference = Nothing

            ' Without a session, the document manager's current active document is used.
            If cadSessionValue Is Nothing Then
                documentReference = obveVik.DocumentManagerMode.ActiveDocument
            Else
                ' The session must be the concrete CadSession type, since DirectCast throws
                ' InvalidCastException for any other ICadSession implementation.
                Dim context_ As IDocumentContext = DirectCast(cadSessionValue, CadSession).Context
                ' With an empty active path no lookup is made, so documentReference stays Nothing
                ' and the activity completes below without running the body.
                If Not String.IsNullOrEmpty(context_.ActiveDocumentPath) Then
                    documentReference = obveVik.DocumentManagerMode.DocumentReferences.GetReference(context_.ActiveDocumentPath)
                End If
            End If

            If documentReference Is Nothing Then
                OnCompleted(context)
                Return
            End If

            documentReference.Read()

            Dim parameters As New Dictionary(Of String, Object)
            parameters.Add("Document", documentReference)
            ' The dictionary key must match the delegate's argument name Document; passing
            ' OnCompleted as the callback makes the activity finish only after the body has run.
            context.ScheduleDelegate(UseDocument, parameters, AddressOf OnCompleted)
        End Sub
    End Class

    Public Class DocumentDelegate
        Inherits ActivityDelegate

        ''' <summary>
        ''' The single argument the body receives; its name matches the default expression of
        ''' DocumentActivity.Document.
        ''' </summary>
        Public Property Document As DelegateInArgument(Of Global.SolbeLia.ObveVik.Activities.Api.IDocument)
    End Class

    Public MustInherit Class DocumentActivity
        Inherits ObveVikActivityBase

        Protected Sub New()
            MyBase.New()
            ' The VisualBasicValue default resolves the name Document at run time, so an activity
            ' placed inside UsingActiveDocument picks up the delegate's argument without explicit
            ' binding.
            Document = New VisualBasicValue(Of Global.SolbeLia.ObveVik.Activities.Api.IDocument)("Document")
        End Sub

        <RequiredArgument>
        <Category("Input")>
        <Description("Document on which this operation should be performed.")>
        Public Property Document As InArgument(Of Global.SolbeLia.ObveVik.Activities.Api.IDocument)
    End Class
End Namespace
