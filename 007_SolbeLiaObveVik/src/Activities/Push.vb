' Generic activity that adds an item to a Stack(Of TValue), taken from its Value argument or from
' what a child body produces. SetStackItemDelegate exposes Value as an out-argument. When a body
' is attached, Execute schedules it with no inputs. OnValueCompleted then reads the body's output,
' falls back to the Value argument, pushes the result and completes. Without a body, the push and
' completion happen synchronously inside Execute.
Imports System.Activities
Imports System.Activities.Presentation.PropertyEditing
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

    Public Class SetStackItemDelegate(Of TValue)
        Inherits ActivityDelegate

        Public Property Value As DelegateOutArgument(Of TValue)

    End Class

    <ActivityGroup("Collections")>
    Public Class Push(Of TValue)
        Inherits ObveVikActivityBase

        Public Sub New()
            Stack = New VisualBasicValue(Of Stack(Of TValue))("Stack")
        End Sub

        <Category("Input")>
        <Description("Stack to be updated.")>
        <RequiredArgument>
        Public Property Stack As InArgument(Of Stack(Of TValue))

        <Category("Input")>
        <Description("Value to be pushed into the stack.")>
        Public Property Value As InArgument(Of TValue)

        <Browsable(False)>
        Public Property PushValue As SetStackItemDelegate(Of TValue)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim implementation = MyBase.GetObveVik(context)
            If implementation Is Nothing OrElse
                Not implementation.IsCancellationRequested Then

                MyBase.Execute(context)

                If Not Me.IsEnabled.Get(context) Then
                    Me.OnCompleted(context)
                    Return
                End If

                Dim currentStack = Me.Stack.Get(context)
                If currentStack Is Nothing Then
                    Throw New InvalidOperationException("Stack is not defined.")
                End If

                If PushValue Is Nothing OrElse
                    PushValue.Handler Is Nothing Then

                    ' On the direct path, the Value argument is pushed as read, with no Nothing
                    ' check.
                    currentStack.Push(Me.Value.Get(context))
                    Me.OnCompleted(context)
                    Return
                End If

                ' The delegate has only an out-argument, so the input dictionary stays empty.
                Dim inputParameters As New Dictionary(Of String, Object)
                context.ScheduleDelegate(Me.PushValue,
                                          inputParameters,
                                          AddressOf Me.OnValueCompleted)
            End If
        End Sub

        ''' <summary>
        ''' The runtime calls this once the body finishes, passing the body's outputs keyed by
        ''' argument name.
        ''' </summary>
        Private Sub OnValueCompleted(context As NativeActivityContext,
                                     instance As ActivityInstance,
                                     output As IDictionary(Of String, Object))

            ' The key must match SetStackItemDelegate.Value for the output to be found.
            Dim val As TValue = CType(output("Value"), TValue)
            ' A body that leaves its output Nothing falls back to the Value argument; for a
            ' value-type TValue such as Integer this test is never true, so a 0 from the body is
            ' pushed as it is.
            If val Is Nothing Then
                val = Value.Get(context)
            End If
            ' The stack is read again from the context because Execute's local variable is out of
            ' scope by the time this runs; Execute already rejected a Nothing stack before
            ' scheduling.
            Stack.Get(context).Push(val)
            Me.OnCompleted(context)
        End Sub


    End Class

End Namespace
