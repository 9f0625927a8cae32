' Generic activity that reads the top item of a Stack(Of TValue) without removing it, writes it to
' Value and can hand it to a child body. GetStackItemDelegate passes the item to that body through
' its Value in-argument and is also used by Pop. Execute fills the delegate's "Value" key when
' scheduling. Completion goes to OnCompleted, either at once or when the body finishes.
Imports System.Activities
Imports System.Activities.Presentation.PropertyEditing
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

    Public Class GetStackItemDelegate(Of TValue)
        Inherits ActivityDelegate

        Public Property Value As DelegateInArgument(Of TValue)

    End Class

    <ActivityGroup("Collections")>
    Public Class Peek(Of TValue)
        Inherits ObveVikActivityBase

        Public Sub New()
            ' The default expression binds to a workflow variable named Stack, so the activity
            ' works unchanged inside a scope that declares one.
            Stack = New VisualBasicValue(Of Stack(Of TValue))("Stack")
        End Sub

        <Category("Input")>
        <Description("Stack to peek value from.")>
        <RequiredArgument>
        Public Property Stack As InArgument(Of Stack(Of TValue))

        <Category("Output")>
        <Description("Variable to receive the topmost value in the stack.")>
        Public Property Value As OutArgument(Of TValue)

        <Browsable(False)>
        Public Property PeekValue As GetStackItemDelegate(Of TValue)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim implementation = MyBase.GetObveVik(context)
            If implementation Is Nothing OrElse
                Not implementation.IsCancellationRequested Then

                MyBase.Execute(context)

                ' A disabled activity completes at once, leaving Value unset and the stack
                ' unchanged.
                If Not Me.IsEnabled.Get(context) Then
                    Me.OnCompleted(context)
                    Return
                End If

                Dim currentStack = Me.Stack.Get(context)
                If currentStack Is Nothing Then
                    Throw New InvalidOperationException("Stack is not defined.")
                End If

                ' Stack.Peek throws InvalidOperationException on an empty stack, so an empty stack
                ' faults the activity here instead of yielding a default value.
                Value.Set(context, currentStack.Peek())

                ' Without a body, the activity completes right after Value is set.
                If PeekValue Is Nothing OrElse
                    PeekValue.Handler Is Nothing Then

                    Me.OnCompleted(context)
                    Return
                End If

                Dim inputParameters As New Dictionary(Of String, Object)
                ' The key must match the delegate's Value property; peeking again returns the same
                ' item, because nothing has been removed since the earlier peek.
                inputParameters("Value") = currentStack.Peek()
                context.ScheduleDelegate(Me.PeekValue,
                                          inputParameters,
                                          AddressOf Me.OnCompleted)
            End If
        End Sub

    End Class

End Namespace
