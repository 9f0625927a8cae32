' Base for activities that compare two texts and write the result into the enclosing condition.
' Execute pushes a wrapper for operand A and runs OperandA. OnValueACompleted pops it, pushes the
' B wrapper and runs OperandB. OnValueBCompleted pops that wrapper, passes both texts to the
' subclass's Compare and stores the outcome in the condition on top of the stack; it then disposes
' both wrappers and completes. Each operand runs with its own wrapper on top of the string builder
' stack.
Imports System.Activities.Statements
Imports System.Activities
Imports SolbeLia.ObveVik.Api
Imports System.Collections.ObjectModel

Namespace SolbeLia.ObveVik
Public MustInherit Class Comparison
    Inherits ActivityBase

    Private _operandA As Sequence = New Sequence()

    Public ReadOnly Property OperandA As Collection(Of Activity)
        Get
            Return _operandA.Activities
        End Get
    End Property

    Private _operandB As Sequence = New Sequence()

    Public ReadOnly Property OperandB As Collection(Of Activity)
        Get
            Return _operandB.Activities
        End Get
    End Property

    ''' <summary>
    ''' The wrappers live in workflow variables because the operands finish in later callbacks, not
    ''' within Execute.
    ''' </summary>
    Private _valueA As Variable(Of StringBuilderWrapper) = New Variable(Of StringBuilderWrapper)
    Private _valueB As Variable(Of StringBuilderWrapper) = New Variable(Of StringBuilderWrapper)
    Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)

        metadata.AddImplementationVariable(_valueA)
        metadata.AddImplementationVariable(_valueB)
        metadata.AddImplementationChild(_operandA)
        metadata.AddImplementationChild(_operandB)
    End Sub

    ''' <summary>
    ''' Receives the finished texts of operand A and operand B, in that order, and returns the
    ''' condition value.
    ''' </summary>
    Protected MustOverride Function Compare(ByVal valueA As String, ByVal valueB As String) As Boolean

    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
        Dim localResources = New ResourceStacks(context)
        Dim obveVik = localResources.ObveVik.Peek()
        ' A requested cancellation returns before any operand is scheduled.
        If obveVik IsNot Nothing AndAlso obveVik.CancellationToken.IsCancellationRequested Then
            Return
        End If

        MyBase.Execute(context)

        Dim sbA = New StringBuilderWrapper()
        _valueA.Set(context, sbA)

        Dim sbB = New StringBuilderWrapper()
        _valueB.Set(context, sbB)


        With localResources.StringBuilder
            .Push(sbA, Me)
            context.ScheduleActivity(_operandA, AddressOf Me.OnValueACompleted, AddressOf FaultHandler)
        End With
    End Sub

    Private Sub OnValueACompleted(ByVal context As System.Activities.NativeActivityContext, ByVal activity As System.Activities.ActivityInstance)
        Dim localResources = New ResourceStacks(context)
        With localResources.StringBuilder

            ' A's wrapper is popped before B's is pushed, so OperandB runs with only its own
            ' wrapper on top.
            .Pop(Me)
            Dim sbA = _valueA.Get(context)
            Dim sbB = _valueB.Get(context)
            .Push(sbB, Me)
            context.ScheduleActivity(_operandB, AddressOf Me.OnValueBCompleted, AddressOf FaultHandler)

        End With

    End Sub

    Private Sub OnValueBCompleted(ByVal context As System.Activities.NativeActivityContext, ByVal activity As System.Activities.ActivityInstance)
        Dim localResources = New ResourceStacks(context)
        With localResources.StringBuilder
            .Pop(Me)

            ' Peeked after popping B, this is the enclosing activity's condition, for example the
            ' one And pushed. If no condition is on the stack, the result is discarded.
            Dim condition = localResources.Condition.Peek()
            Dim sbA = _valueA.Get(context)
            Dim sbB = _valueB.Get(context)
            If Not condition Is Nothing Then
                condition.Value = Compare(sbA.ToString, sbB.ToString)
            End If
            sbA.Dispose()
            sbB.Dispose()
            ' Clearing the variables drops the references to the disposed wrappers.
            _valueA.Set(context, Nothing)
            _valueB.Set(context, Nothing)

            MyBase.OnCompleted(context, activity)

        End With
        

    End Sub
    ''' <summary>
    ''' These are default captions for the two operands; subclasses override B's caption to match
    ''' their test.
    ''' </summary>
    Public Overridable ReadOnly Property OperandADescription As String
        Get
            Return "If this..."
        End Get
    End Property

    Public Overridable ReadOnly Property OperandBDescription As String
        Get
            Return "Equals this..."
        End Get
    End Property

End Class
End Namespace
