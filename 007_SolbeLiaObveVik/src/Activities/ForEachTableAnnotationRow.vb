' Runs a workflow delegate once for each row of a table annotation, passing the row and its
' zero-based index. Execute checks cancellation and the enabled flag, creates the row enumerator
' and stores it with a counter in implementation variables. It then starts the loop by calling
' EnumerateNext, which is also the delegate's completion callback, so the rows are handled one
' after another. When the rows run out or cancellation is seen, OnCompleted disposes the
' enumerator.
Imports System.Activities
Imports System.ComponentModel
Imports System.Activities.Presentation
Imports System.Drawing
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities
  ''' <summary> Iterates over the rows of a table. </summary>
  <ActivityGroup("Interact with Documents")> _
  <ToolboxBitmap(GetType(ForEachTableAnnotation), "Refresh_32x32.png")> _
  Public Class ForEachTableAnnotationRow
    Inherits Api.ActivityBase

    ''' <summary> Table whose rows should be enumerated. </summary>
    <RequiredArgument()> _
    <Category("Input")> _
    <Description("Table whose rows should be enumerated.")> _
    Public Property Table As New InArgument(Of ITableAnnotation)(New VisualBasicValue(Of ITableAnnotation)("Table"))

    ''' <summary>
    ''' Keeps the enumerator between delegate callbacks; as an implementation variable it lives in
    ''' the workflow context, one per running instance.
    ''' </summary>
    Private _enumerator As New Variable(Of IEnumerator(Of ITableRow))
    ''' <summary>
    ''' Position passed with the next row, e.g. the third row is handed Index 2.
    ''' </summary>
    Private _index As New Variable(Of Integer)

    <Browsable(False)> _
    Public Property UseRow As TableAnnotationRowDelegate

    Protected Overrides Sub Execute(context As NativeActivityContext)
      If IsCancellationRequested(context) Then Return
      MyBase.Execute(context)
      If Not IsEnabled.Get(context) Then
        OnCompleted(context)
        Return
      End If

      Const ExceptionMessage As String = "Failed to enumerate table rows: "
      Dim tableAnnotation As ITableAnnotation = Me.Table.Get(context)
      If tableAnnotation Is Nothing Then Throw New ArgumentException(ExceptionMessage & "Table is not set.")
      ' With no handler there is nothing to run per row, so the activity completes before any
      ' enumerator is created.
      If UseRow Is Nothing OrElse UseRow.Handler Is Nothing Then OnCompleted(context) : Return

      Dim e As IEnumerator(Of ITableRow) = tableAnnotation.CreateRowEnumerator()
      _index.Set(context, 0)
      _enumerator.Set(context, e)
      ' The Nothing arguments fill the completion-callback signature so the first row is scheduled
      ' the same way as later ones.
      EnumerateNext(context, Nothing, Nothing)
    End Sub

    Private Sub EnumerateNext(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
      Dim e As IEnumerator(Of ITableRow) = _enumerator.Get(context)

      ' Cancellation is checked before each row, so a cancel takes effect once the row in progress
      ' finishes.
      If Not IsCancellationRequested(context) AndAlso e.MoveNext() Then
        Dim index = _index.Get(context)

        Dim arguments As New Dictionary(Of String, Object)
        arguments.Add("Row", e.Current)
        arguments.Add("Index", index)
        context.ScheduleDelegate(Me.UseRow, arguments, AddressOf EnumerateNext, Nothing)
        ' The delegate runs only after this method returns, and the index it receives was already
        ' placed in the arguments.
        _index.Set(context, index + 1)
      Else
        OnCompleted(context)
      End If
    End Sub

    ''' <summary>
    ''' Also reached when the activity is disabled or has no handler; the enumerator is then
    ''' Nothing, which the check below allows.
    ''' </summary>
    Protected Overrides Sub OnCompleted(context As NativeActivityContext)
      MyBase.OnCompleted(context)

      Dim e As IEnumerator(Of ITableRow) = _enumerator.Get(context)
      If e IsNot Nothing Then e.Dispose()
    End Sub

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      ' Registering both variables is what makes their Get and Set calls on the context valid.
      metadata.AddImplementationVariable(_enumerator)
      metadata.AddImplementationVariable(_index)
    End Sub

  End Class

  Public Class TableAnnotationDelegate
    Inherits ActivityDelegate

    Public Property Table As DelegateInArgument(Of ITableAnnotation)
    Public Property Index As DelegateInArgument(Of Integer)
  End Class

  Public Class TableAnnotationRowDelegate
    Inherits ActivityDelegate

    Public Property Row As DelegateInArgument(Of ITableRow)
    Public Property Index As DelegateInArgument(Of Integer)
  End Class

End Namespace
