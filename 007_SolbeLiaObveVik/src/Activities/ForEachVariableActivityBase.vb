' Base activity that schedules its UseVariableDefinition body once per variable definition
' supplied by a subclass. Execute asks CreateEnumerator for the items, stores their IEnumerator in
' an implementation variable, then calls InternalExecute. InternalExecute advances one item,
' schedules the body with it, and names itself as the completion callback, so each body run
' finishes before the next item starts. The activity completes when it is disabled, when no
' enumerator is returned, when the items run out, or when cancellation is seen between items.
Option Strict On
Option Explicit On

Imports System.Activities
Imports System.Activities.Validation
Imports System.Collections
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    Public MustInherit Class ForEachVariableActivityBase
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' The loop position lives in a workflow variable rather than a field, so each running
        ''' instance of the activity keeps its own place.
        ''' </summary>
        Private ReadOnly _enumerator As New Variable(Of IEnumerator(Of Api.IVariableDefinition))

        <Browsable(False)>
        Public Property UseVariableDefinition() As VariableDefinitionDelegate

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            ' The variable must be registered here, or reading and setting it during execution
            ' fails.
            metadata.AddImplementationVariable(_enumerator)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)

            If IsCancellationRequested(context) Then
                Return
            End If

            MyBase.Execute(context)
            If Not Me.IsEnabled.Get(context) Then
                OnCompleted(context)
            Else

                Dim enumItems = CreateEnumerator(context)
                If enumItems Is Nothing Then
                    OnCompleted(context)
                Else
                    Me._enumerator.Set(context, enumItems.Items().GetEnumerator)
                    ' The first step is started by hand, with no completed child instance or
                    ' outputs.
                    InternalExecute(context, Nothing, Nothing)
                End If
            End If
        End Sub

        Private Sub InternalExecute(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
            Dim iter = _enumerator.Get(context)
            ' Cancellation is checked before advancing, so a cancel takes effect between items and
            ' never part way through a body.
            If Not IsCancellationRequested(context) AndAlso
                iter.MoveNext() Then

                Dim data = New Dictionary(Of String, Object)
                ' The key must match the delegate's VariableDefinition argument name, because
                ' scheduled delegate arguments are bound by name.
                data("VariableDefinition") = iter.Current
                context.ScheduleDelegate(
                    Me.UseVariableDefinition,
                    data,
                    AddressOf InternalExecute,
                    Nothing)
            Else
                OnCompleted(context, activity)
            End If
        End Sub

        Protected MustOverride Function CreateEnumerator(context As NativeActivityContext) As VariableEnumeratorBase

    End Class

End Namespace
