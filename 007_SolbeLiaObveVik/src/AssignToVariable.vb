' Workflow activity that gathers text written by its child activities and stores it in a variable.
' Execute puts a fresh StringBuilderWrapper into a workflow variable and pushes it onto the
' StringBuilder resource stack, so children run in the inner sequence append to it. OnCompleted
' pops it, writes the collected text and ValueSource into the variable named by VariableRef, then
' disposes the builder. The push in Execute and the pop in OnCompleted must stay paired, both
' keyed to this instance.
Imports SolbeLia.Library.Activities.ActivityMapping
Imports SolbeLia.ObveVik.Activities
Imports System.Activities
Imports System.Activities.Statements
Imports System.Collections.ObjectModel
Imports System.ComponentModel.Composition
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Markup

Namespace SolbeLia.ObveVik
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.AssignToVariableDesigner, SolbeLia.ObveVik.Activities")>
    <ToolboxBitmap(GetType(AssignToVariable), "Properties_32x32")>
    Public NotInheritable Class AssignToVariable
        Inherits VariableBase

        ''' <summary>
        ''' Declared as an implementation child in CacheMetadata, because the workflow runtime
        ''' refuses to schedule an undeclared activity.
        ''' </summary>
        Private _innerSequence As New Sequence
        ''' <summary>
        ''' Per-instance workflow variable, so the builder created in Execute is still reachable in
        ''' the OnCompleted callback.
        ''' </summary>
        Private _stringBuilder As New Variable(Of StringBuilderWrapper)

        Public ReadOnly Property Activities As Collection(Of Activity)
            Get
                Return _innerSequence.Activities
            End Get
        End Property

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationChild(_innerSequence)
            metadata.AddImplementationVariable(_stringBuilder)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim resources As New ResourceStacks(context)

            Dim cw = resources.ObveVik.Peek

            ' A cancelled run returns before the base Execute and before scheduling, so the
            ' activity completes without touching the stacks or the variable.
            If cw IsNot Nothing AndAlso cw.CancellationToken.IsCancellationRequested Then Return

            MyBase.Execute(context)

            Dim stack = resources.StringBuilder

            Dim builder As New StringBuilderWrapper
            _stringBuilder.Set(context, builder)

            ' Pushed with Me as owner; the matching Pop(Me) in OnCompleted removes it once the
            ' children finish.
            resources.StringBuilder.Push(builder, Me)

            context.ScheduleActivity(_innerSequence, AddressOf OnCompleted, AddressOf FaultHandler)
        End Sub
        Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)

            Dim resources As New ResourceStacks(context)

            Dim stack = resources.StringBuilder
            ' Undoes the push from Execute, keeping the stack balanced for enclosing activities.
            stack.Pop(Me)

            Dim source = resources.VariableSource.Peek
            ' Falls back to the ObveVik entry when no variable source is on the stack. If
            ' neither is present, the text is discarded.
            If source Is Nothing Then source = resources.ObveVik.Peek

            Dim builder = _stringBuilder.Get(context)

            If source IsNot Nothing Then
                ' The source's default indexer resolves VariableRef to the variable; ValueSource
                ' is copied over before the text is stored.
                Dim variable = source(VariableRef)
                variable.ValueSource = ValueSource
                variable.Value = builder.Builder.ToString
            End If

            ' Clearing the workflow variable before disposing leaves no disposed builder reachable
            ' from this instance.
            _stringBuilder.Set(context, Nothing)
            builder.Dispose()

            MyBase.OnCompleted(context, activity)
        End Sub

    End Class
End Namespace
