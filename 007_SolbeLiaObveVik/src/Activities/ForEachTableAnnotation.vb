' Workflow activity that runs a handler for each table annotation of the bound document, of the
' kind chosen by TableAnnotationType. Execute gets the enumerator from the document and stores it
' with a counter in implementation variables. EnumerateNext then schedules the handler for one
' table at a time, with itself as the completion callback. Each table is disposed after its
' handler when DisposeTables is set, and the enumerator is disposed on cancellation or in
' OnCompleted.
Option Explicit On
Option Strict On

Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Documents")>
    <ToolboxBitmap(GetType(ForEachTableAnnotation), "Refresh_32x32.png")>
    Public Class ForEachTableAnnotation
        Inherits DocumentActivity


        Private _enumerator As Variable(Of IEnumerator(Of ITableAnnotation)) = New Variable(Of IEnumerator(Of ITableAnnotation))

        Private _index As Variable(Of Integer) = New Variable(Of Integer)

        <Browsable(False)>
        Public Property UseTable As TableAnnotationDelegate

        Public Property TableAnnotationType As TableAnnotationType = TableAnnotationType.All

        ''' <summary>
        ''' When true, each table is disposed as soon as its handler finishes, so a handler must not
        ''' keep a reference to it beyond its own run.
        ''' </summary>
        Public Property DisposeTables As Boolean = True

        Protected Overrides Sub Execute(context As NativeActivityContext)
            If IsCancellationRequested(context) Then
                Return
            End If
            MyBase.Execute(context)
            If Not IsEnabled.Get(context) Then
                OnCompleted(context)
                Return
            End If
            Dim d As DocumentReference = CType(Me.Document.Get(context), DocumentReference)
            If d Is Nothing Then
                Throw New ArgumentException("Failed to enumerate table annotations: Document is not set.")
            End If
            If UseTable Is Nothing OrElse UseTable.Handler Is Nothing Then
                OnCompleted(context)
                Return
            End If

            Dim enumerator As IEnumerator(Of ITableAnnotation) = d.Document.CreateTableAnnotationEnumerator(TableAnnotationType)
            _index.Set(context, 0)
            _enumerator.Set(context, enumerator)
            EnumerateNext(context, Nothing, Nothing)
        End Sub

        Private Sub EnumerateNext(context As NativeActivityContext, activity As System.Activities.ActivityInstance, output As IDictionary(Of String, Object))
            Dim enumerator = _enumerator.Get(context)
            ' The table handed to the handler that just finished is still Current here, so it is
            ' disposed before MoveNext replaces it.
            If DisposeTables AndAlso enumerator.Current IsNot Nothing Then
                enumerator.Current.Dispose()
            End If
            If IsCancellationRequested(context) Then
                ' The variable is cleared after disposal so that no later read finds a disposed
                ' enumerator.
                enumerator.Dispose()
                _enumerator.Set(context, Nothing)
                Return
            End If
            If enumerator.MoveNext() Then
                Dim i = _index.Get(context)
                Dim args = New Dictionary(Of String, Object)
                args.Add("Table", enumerator.Current)
                ' The counter is read before scheduling and incremented afterwards, so the first
                ' table gets Index 0 and the second gets 1.
                args.Add("Index", i)
                context.ScheduleDelegate(Me.UseTable, args, AddressOf Me.EnumerateNext)
                _index.Set(context, i + 1)
            Else
                OnCompleted(context)
            End If
        End Sub

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_enumerator)
            metadata.AddImplementationVariable(_index)
        End Sub


        Protected Overrides Sub OnCompleted(context As NativeActivityContext)
            MyBase.OnCompleted(context)
            ' The enumerator is Nothing when completion comes from the disabled or no-handler
            ' paths in Execute, which run before it is stored.
            Dim enumerator = _enumerator.Get(context)
            If enumerator IsNot Nothing Then
                enumerator.Dispose()
            End If
        End Sub
    End Class

End Namespace
