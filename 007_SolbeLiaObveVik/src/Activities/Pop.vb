' Generic activity that removes the top item of a Stack(Of TValue), stores it in Value and can
' hand it to a child body through a GetStackItemDelegate. The pop happens before any body is
' scheduled, so the stack is already one item shorter when the child runs. Completion reaches
' OnCompleted either directly or after the child finishes.
Imports System.Activities
Imports System.Activities.Presentation.PropertyEditing
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

    <ActivityGroup("Collections")>
    Public Class Pop(Of TValue)
        Inherits ObveVikActivityBase

        Public Sub New()
            Stack = New VisualBasicValue(Of Stack(Of TValue))("Stack")
        End Sub

        <Category("Input")>
        <Description("Stack to be updated.")>
        <RequiredArgument>
        Public Property Stack As InArgument(Of Stack(Of TValue))

        <Category("Output")>
        <Description("Variable to receive the value popped from the stack.")>
        Public Property Value As OutArgument(Of TValue)

        <Browsable(False)>
        Public Property PopValue As GetStackItemDelegate(Of TValue)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim implementation = MyBase.GetObveVik(context)
            If implementation Is Nothing OrElse
                Not implementation.IsCancellationRequested Then

                MyBase.Execute(context)

                ' When the activity is disabled nothing is popped, so the stack keeps its count.
                If Not Me.IsEnabled.Get(context) Then
                    Me.OnCompleted(context)
                    Return
                End If

                Dim currentStack = Me.Stack.Get(context)
                If currentStack Is Nothing Then
                    Throw New InvalidOperationException("Stack is not defined.")
                End If

                ' Pop throws InvalidOperationException on an empty stack; the item is taken once
                ' and reused for both Value and the body.
                Dim val = currentStack.Pop()
                Me.Value.Set(context, val)

                If PopValue Is Nothing OrElse
                    PopValue.Handler Is Nothing Then

                    Me.OnCompleted(context)
                    Return
                End If

                Dim inputParameters As New Dictionary(Of String, Object)
                ' The key "Value" binds to GetStackItemDelegate.Value inside the body.
                inputParameters("Value") = val
                context.ScheduleDelegate(Me.PopValue,
                                          inputParameters,
                                          AddressOf Me.OnCompleted)
            End If
        End Sub

    End Class

End Namespace
