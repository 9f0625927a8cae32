' Inverts the result of its Body. Execute pushes a fresh Condition, whose Value starts as False,
' and runs Body. OnCompleted pops that condition and writes the negated value into the enclosing
' condition. Nothing is pushed or scheduled unless Body is set.
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik
Namespace SolbeLia.ObveVik
<ToolboxBitmap(GetType(System.Activities.Statements.If), "Cancel_32x32.png")>
<Designer("SolbeLia.ObveVik.Activities.NotDesigner, SolbeLia.ObveVik.Activities")>
Public Class [Not]
    Inherits ActivityBase

    Public Property Body As Activity

    ''' <summary>
    ''' Keeps the pushed Condition reachable from the completion callback.
    ''' </summary>
    Private _currentCondition As Variable(Of Condition) = New Variable(Of Condition)()
    Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)
        metadata.AddImplementationVariable(_currentCondition)
    End Sub

    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
        Dim localResources = New ResourceStacks(context)
        Dim obveVik = localResources.ObveVik.Peek()
        ' A requested cancellation returns before Body is scheduled.
        If obveVik IsNot Nothing AndAlso obveVik.CancellationToken.IsCancellationRequested Then
            Return
        End If

        If Not Body Is Nothing Then
            MyBase.Execute(context)
            Dim condition = New Condition()
            _currentCondition.Set(context, condition)
            localResources.Condition.Push(condition, Me)
            ' Example: if Body is an Equals on "a" and "a", the inner value becomes True and the
            ' enclosing condition gets False. A Body that writes nothing leaves the inner value
            ' False, which yields True.
            context.ScheduleActivity(Body, AddressOf Me.OnCompleted, AddressOf FaultHandler)


        End If
    End Sub

    Protected Overrides Sub OnCompleted(ByVal context As System.Activities.NativeActivityContext, ByVal activity As System.Activities.ActivityInstance)
        MyBase.OnCompleted(context, activity)
        Dim localResources = New ResourceStacks(context)
        Dim durrent = _currentCondition.Get(context)
        With localResources.Condition
            .Pop(Me)
            Dim condition = .Peek()
            If Not condition Is Nothing Then
                condition.Value = Not durrent.Value
            End If
        End With

        _currentCondition.Set(context, Nothing)
    End Sub


End Class
End Namespace
