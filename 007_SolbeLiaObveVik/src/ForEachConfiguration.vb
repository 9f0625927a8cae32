' Runs a body of activities once per configuration of the current document, with a BomRow for that
' configuration as the current row. Execute stores an enumerator over the document's
' configurations in a workflow variable and calls InternalExecute. InternalExecute is also the
' body's completion callback, so each pass advances the enumerator and schedules the body again,
' until the enumerator is exhausted or cancellation is requested. One BomRow entry owned by this
' activity stays on the stack from Execute until OnCompleted.
Imports System.Activities
Imports System.Activities.Statements
Imports System.ComponentModel.Design
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.Interfaces.Cad
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Reactive.Linq

Namespace SolbeLia.ObveVik
    <ToolboxBitmap(GetType(ForEachComponent), "Refresh_32x32.png")>
    <Designer("SolbeLia.ObveVik.Activities.ForEachSelectionDesigner, SolbeLia.ObveVik.Activities")>
    Public Class ForEachConfiguration
        Inherits ActivityBase

        Private ReadOnly _innerSequence As New Sequence()

        Private ReadOnly _enumerator As New Variable(Of IEnumerator(Of IConfiguration))

        Public ReadOnly Property Activities() As Collection(Of Activity)
            Get
                Return _innerSequence.Activities
            End Get
        End Property

        Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationChild(_innerSequence)
            metadata.AddImplementationVariable(_enumerator)
        End Sub

        Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
            MyBase.Execute(context)
            Dim resources = New ResourceStacks(context)
            Dim cw = resources.ObveVik.Peek()
            Dim doc = GetCurrentDocumentReference(context)
            ' This placeholder gives the first InternalExecute pop, or the OnCompleted pop on the
            ' no-document path, an entry to remove.
            resources.BomRow.Push(Nothing, Me)

            If doc Is Nothing Then
                OnCompleted(context, Nothing)
                Return
            End If

            Dim configurations = doc.Document.Configurations.Values.GetEnumerator()
            ' Held in a variable rather than a field because it must survive between the body's
            ' completion callbacks.
            _enumerator.Set(context, configurations)
            InternalExecute(context, Nothing)
        End Sub

        Private Sub InternalExecute(ByVal context As NativeActivityContext, ByVal instance As ActivityInstance)
            Dim resources = New ResourceStacks(context)
            Dim cw = resources.ObveVik.Peek()
            Dim enumerator As IEnumerator(Of IConfiguration) = _enumerator.Get(context)

            If Not cw.CancellationToken.IsCancellationRequested AndAlso enumerator.MoveNext() Then
                ' Replaces the previous configuration's row, or the placeholder, instead of
                ' stacking rows.
                resources.BomRow.Pop(Me)

                Dim config = enumerator.Current
                ' The reference is looked up by the configuration's document path and
                ' configuration name.
                Dim configRef = cw.DocumentManagerMode.DocumentReferences.GetReference(config.Document.FullPath, config.Name, Nothing)
                Dim row = New BomRow(cw.DocumentManagerMode, configRef)
                resources.BomRow.Push(row, Me)
                context.ScheduleActivity(_innerSequence, AddressOf InternalExecute)
            Else
                ' Reached on exhaustion or cancellation; OnCompleted removes the row still on the
                ' stack.
                OnCompleted(context, Nothing)
            End If
        End Sub

        Protected Overrides Sub OnCompleted(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)
            MyBase.OnCompleted(context, activity)
            Dim resources = New ResourceStacks(context)
            resources.BomRow.Pop(Me)
        End Sub


    End Class
End Namespace
