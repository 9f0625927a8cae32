' Generic scope activity that makes sure Result holds a Stack(Of TValue) and lets a child body
' work on it. When Result yields Nothing, a new empty stack is created and written back before the
' body runs. UpdateStackDelegate hands that stack to the body under the key "Stack", so Push, Pop
' and Peek inside the body can act on it. Completion goes through OnCompleted directly or once the
' body ends.
Imports System.Activities
Imports System.Activities.Presentation.PropertyEditing
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    Public Class UpdateStackDelegate(Of TValue)
        Inherits ActivityDelegate

        Public Property Stack As DelegateInArgument(Of Stack(Of TValue))

    End Class

    <ActivityGroup("Collections")>
    Public Class UsingStack(Of TValue)
        Inherits ObveVikActivityBase

        <Category("Input / Output")>
        <Description("Stack to be updated. Optional.")>
        Public Property Result As InOutArgument(Of Stack(Of TValue))

        <Browsable(False)>
        Public Property UpdateStack As UpdateStackDelegate(Of TValue)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim implementation = MyBase.GetObveVik(context)
            If implementation Is Nothing OrElse
                Not implementation.IsCancellationRequested Then

                MyBase.Execute(context)

                If Not Me.IsEnabled.Get(context) Then
                    Me.OnCompleted(context)
                    Return
                End If

                ' Result is optional, and a Nothing here, whether from an unbound argument or a
                ' variable holding Nothing, leads to a new stack.
                Dim resultStack = Me.Result.Get(context)
                If resultStack Is Nothing Then
                    resultStack = New Stack(Of TValue)
                    ' The new stack is written back so that Result holds it after the activity
                    ' completes.
                    Me.Result.Set(context, resultStack)
                End If

                ' The body is scheduled only when both the delegate and its handler exist;
                ' otherwise the activity completes straight away with the stack as it is.
                If UpdateStack IsNot Nothing AndAlso
                    UpdateStack.Handler IsNot Nothing Then

                    Dim inputParameters As New Dictionary(Of String, Object)
                    ' The key must match UpdateStackDelegate.Stack for the body to receive the
                    ' stack.
                    inputParameters("Stack") = resultStack
                    context.ScheduleDelegate(Me.UpdateStack,
                                              inputParameters,
                                              AddressOf Me.OnCompleted)
                Else
                    Me.OnCompleted(context)
                End If
            End If
        End Sub

    End Class

End Namespace
