' Activities that open, activate or close a document given as a DocumentReference. Each one runs
' base Execute and the enabled check before checking cancellation, and throws if no document is
' set. OpenDocument replaces a disposed reference with a fresh one looked up by full path. In a
' 3DEXPERIENCE context it activates the document instead of opening it, and passes the result to
' an optional delegate.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
  ''' <summary>
  ''' Opens the document and, if a handler is set, runs it before completing.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class OpenDocument
    Inherits DocumentActivity
    <Browsable(False)> _
    Public Property OnDocumentOpened As OpenDocumentDelegate

    <Category("Input")> _
    <Description("If cehcked, discard document events generated when opening the document.")> _
    Public Property DiscardDocumentEvents As New InArgument(Of Boolean)(False)

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        OnCompleted(context)
        Return
      End If

      ' On cancellation it returns without calling OnCompleted.
      If IsCancellationRequested(context) Then Return
      Dim doc As DocumentReference = DirectCast(Me.Document.Get(context), DocumentReference)
      If doc Is Nothing Then Throw New ArgumentException("Document to open is not specified.")

      ' If the reference or its document was disposed, a new reference is fetched from the
      ' document manager by full path and read, so later calls act on a live document.
      If doc.IsDisposed OrElse doc.Document.IsDisposed Then
        doc = GetObveVik(context).DocumentManagerMode.DocumentReferences.GetReference(doc.FullPath, Nothing, Nothing, False)
        doc.Read(Nothing, False)
      End If

      Dim wasAlreadyOpen As Boolean = False
      ' In 3DEXPERIENCE the document is only activated and reported as already open; elsewhere
      ' Open is called with the DiscardDocumentEvents flag.
      If doc.Document.Context.ContextType = SolbeLia.Interfaces.Cad.DocumentContextType.ThreeDEXPERIENCE Then
        wasAlreadyOpen = True
        doc.Document.Activate()
      Else
        doc.Open(Me.DiscardDocumentEvents.Get(context))
      End If
      If Me.OnDocumentOpened IsNot Nothing AndAlso Me.OnDocumentOpened.Handler IsNot Nothing Then
        Dim args As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
        ' The delegate gets the reference actually used, which may be the replacement made above.
        args.Add("Document", doc)
        args.Add("DocumentWasAlreadyOpen", wasAlreadyOpen)
        context.ScheduleDelegate(Me.OnDocumentOpened, args, AddressOf OnCompleted, Nothing)
      Else
        OnCompleted(context)
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Brings an already loaded document to the front; it does not re-resolve disposed references.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class ActivateDocument
    Inherits DocumentActivity
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        OnCompleted(context)
        Return
      End If

      If IsCancellationRequested(context) Then Return
      Dim doc As DocumentReference = DirectCast(Me.Document.Get(context), DocumentReference)
      If doc Is Nothing Then Throw New ArgumentException("Document to activate is not specified.")
      doc.Document.Activate()
      OnCompleted(context)
    End Sub
  End Class

  ''' <summary>
  ''' Closes the referenced document and then completes.
  ''' </summary>
  <ActivityGroup("Interact with Documents")> _
  Public Class CloseDocument
    Inherits DocumentActivity
    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        OnCompleted(context)
        Return
      End If

      If IsCancellationRequested(context) Then Return
      Dim doc As DocumentReference = DirectCast(Me.Document.Get(context), DocumentReference)
      If doc Is Nothing Then Throw New ArgumentException("Document to close is not specified.")
      doc.Close()
      OnCompleted(context)
    End Sub
  End Class

End Namespace
