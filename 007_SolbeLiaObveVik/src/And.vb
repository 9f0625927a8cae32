' Evaluates its child activities in order as a short-circuit logical AND. It pushes a fresh
' Condition set to True onto the shared condition stack, and each child writes its result into it.
' InternalExecute runs once from Execute and again as each child's completion callback, scheduling
' the next child only while the value is still True. When the children run out or one yields
' False, it pops its condition, copies the value into the enclosing condition and completes.
Imports System.Activities
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.OrDesigner, SolbeLia.ObveVik.Activities")>
Public Class [And]
    Inherits ActivityBase

    Private _activities As Collection(Of Activity) = New Collection(Of Activity)

    <Browsable(False)>
    Public ReadOnly Property Activities As Collection(Of Activity)
        Get
            Return _activities
        End Get
    End Property

    ''' <summary>
    ''' The enumerator over Activities is kept in a workflow variable so it survives between child
    ''' completion callbacks.
    ''' </summary>
    Private _enumerator As Variable(Of IEnumerator(Of Activity)) = New Variable(Of IEnumerator(Of Activity))()
    Private _currentCondition As Variable(Of Condition) = New Variable(Of Condition)()
    Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)

        metadata.AddImplementationVariable(_enumerator)
        metadata.AddImplementationVariable(_currentCondition)

    End Sub

    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
        Dim localResources = New ResourceStacks(context)
        Dim obveVik = localResources.ObveVik.Peek()
        ' A requested cancellation ends Execute here, before any condition is pushed or any child
        ' is scheduled.
        If obveVik IsNot Nothing AndAlso obveVik.CancellationToken.IsCancellationRequested Then
            Return
        End If

        If Me.Activities.Count > 0 Then
            MyBase.Execute(context)
            _enumerator.Set(context, _activities.GetEnumerator())
            Dim condition As New Condition()
            condition.Value = True
            _currentCondition.Set(context, condition)
            localResources.Condition.Push(condition, Me)

            InternalExecute(context, Nothing)
        Else
            ' With no children, the enclosing condition is set to False rather than True.
            Dim condition = localResources.Condition.Peek()
            If Not condition Is Nothing Then
                condition.Value = False
            End If

        End If

    End Sub

    Private Sub InternalExecute(ByVal context As System.Activities.NativeActivityContext, ByVal activity As System.Activities.ActivityInstance)
        Dim localResources = New ResourceStacks(context)
        Dim enumerator = _enumerator.Get(context)
        Dim currentCondition = _currentCondition.Get(context)
        ' Example: for children True, False, True, the value is False after the second child, so
        ' the third is never scheduled and the enclosing condition receives False.
        If currentCondition.Value AndAlso enumerator.MoveNext() Then
            context.ScheduleActivity(enumerator.Current, AddressOf Me.InternalExecute, AddressOf FaultHandler)
        Else
            With localResources.Condition
                .Pop(Me)
                Dim condition = .Peek()
                If Not condition Is Nothing Then
                    condition.Value = currentCondition.Value
                End If
                _currentCondition.Set(context, Nothing)
            End With
            MyBase.OnCompleted(context, activity)
        End If


    End Sub
End Class
End Namespace
