' Workflow activity that runs a handler once for each sheet of the bound document, optionally
' narrowed by a name wildcard. Execute builds a lazy sheet query and stores its enumerator and a
' counter in implementation variables. EnumerateNext then advances one sheet, schedules the
' handler and registers itself as the completion callback. Sheets are therefore handled strictly
' one after another until the enumerator runs out and the activity completes.
Option Explicit On
Option Strict On

Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing

Namespace SolbeLia.ObveVik.Activities
    <ActivityGroup("Interact with Drawings")>
    <ToolboxBitmap(GetType(ForEachChildRow), "Refresh_32x32.png")>
    Public Class ForEachSheet
        Inherits DocumentActivity

        <Category("Input")>
        <Description("Wildcard to select which sheets should be enumerated.")>
        Public Property SheetNameFilter As InArgument(Of String)

        <Browsable(False)>
        Public Property HandleSheet As DrawingSheetDelegate

        ''' <summary>
        ''' Implementation variables keep the enumerator and counter for each activity instance
        ''' across callbacks, and CacheMetadata must register both before Get and Set can use them
        ''' at run time.
        ''' </summary>
        Private _enumerator As Variable(Of IEnumerator(Of IDrawingSheet)) = New Variable(Of IEnumerator(Of IDrawingSheet))

        Private _index As Variable(Of Integer) = New Variable(Of Integer)

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_enumerator)
            metadata.AddImplementationVariable(_index)
        End Sub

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
                Throw New ArgumentException("Failed to enumerate drawing sheets: Document is not set.")
            End If
            If HandleSheet Is Nothing OrElse HandleSheet.Handler Is Nothing Then
                OnCompleted(context)
                Return
            End If
            Dim sheetFilter As String = Me.SheetNameFilter.Get(context)
            Dim s As IEnumerable(Of DrawingSheet)
            ' With no filter, every sheet feature is enumerated.
            If String.IsNullOrEmpty(sheetFilter) Then
                s = From f In d.Document.Features
                        Where f.Value.Type = Interfaces.Cad.FeatureType.Sheet
                        Select New DrawingSheet(f.Value)
            Else
                ' Both sides are upper-cased before the Like match, so the wildcard ignores case:
                ' the filter "sheet*" matches "Sheet1" and "SHEET2" but not "Detail".
                s = From f In d.Document.Features
                        Where f.Value.Type = Interfaces.Cad.FeatureType.Sheet And f.Value.Name.ToUpperInvariant Like sheetFilter.ToUpperInvariant
                        Select New DrawingSheet(f.Value)
            End If
            _enumerator.Set(context, s.GetEnumerator())
            _index.Set(context, 0)
            EnumerateNext(context, Nothing, Nothing)
        End Sub

        Private Sub EnumerateNext(context As NativeActivityContext, activity As System.Activities.ActivityInstance, output As IDictionary(Of String, Object))
            Dim enumerator = _enumerator.Get(context)
            ' On cancellation, no further handler is scheduled.
            If IsCancellationRequested(context) Then
                Return
            End If
            If enumerator.MoveNext() Then
                ' The counter is incremented before it is passed, so the first sheet gets Index 1
                ' and the second gets 2.
                Dim i = _index.Get(context)
                _index.Set(context, i + 1)
                Dim args = New Dictionary(Of String, Object)
                args.Add("Sheet", enumerator.Current)
                args.Add("Index", _index.Get(context))
                context.ScheduleDelegate(Me.HandleSheet, args, AddressOf Me.EnumerateNext)
            Else
                OnCompleted(context)
            End If
        End Sub
    End Class
End Namespace
