' Workflow activities that build a tree of conditions, which is later evaluated against an
' IVariableSource. ConditionListBuilder creates a root ConditionList with a chosen mode, outputs
' it, and runs a child delegate that receives the list as Conditions. Leaf activities derived from
' ConditionActivity each add one condition to the list that their Conditions argument resolves to,
' which by default is the in-scope name Conditions. AndConditions, OrConditions and NotConditions
' each create a nested list with a fixed mode and let their own delegate fill it. On completion
' they wrap that list in a ConditionListCondition and append it to the enclosing list, so the tree
' mirrors how the activities are nested in the workflow.
Imports System
Imports System.Activities
Imports System.Activities.Expressions
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.RoutineExecution
Imports System.Activities.Statements
Imports System.Activities.Presentation.Model
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' Its single argument is filled from the dictionary key Conditions, which is the name leaf
    ''' activities resolve by default. Children placed inside the handler therefore add to the list
    ''' passed here.
    ''' </summary>
    Public Class ConditionsDelegate
        Inherits ActivityDelegate

        Public Property Conditions As DelegateInArgument(Of Api.ConditionList)

    End Class

    <ActivityGroup("Conditions")>
    Public Class ConditionListBuilder
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Gets or sets an activity that operates on the condition list.
        ''' </summary>
        <Browsable(False)>
        Public Property BuildConditions As ConditionsDelegate

        ''' <summary>
        ''' Gets or sets a condition list as result of the build process.
        ''' </summary>
        <Category("Output")>
        <Description("Returns the resulting condition list.")>
        Public Property Result As OutArgument(Of Api.ConditionList)

        ''' <summary>
        ''' Copied onto the new list before any child runs. The default is And.
        ''' </summary>
        <Category("Behavior")>
        <Description("Defines how the condition list will be iterpreted.")>
        Public Property Mode As ConditionListMode = ConditionListMode.[And]

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            Dim conditions As New Api.ConditionList
            conditions.Mode = Me.Mode
            ' Result is set before the delegate runs, so the output refers to the same list object
            ' that the children then fill in place.
            Result.Set(context, conditions)

            ' Without a handler, the builder completes with an empty list in the chosen mode.
            If Me.BuildConditions IsNot Nothing AndAlso Me.BuildConditions.Handler IsNot Nothing Then
                Dim p = New Dictionary(Of String, Object)
                p("Conditions") = conditions
                context.ScheduleDelegate(BuildConditions, p, AddressOf Me.OnConditionsEvaluated)
                Return
            End If
            Me.OnCompleted(context)
        End Sub

        ''' <summary>
        ''' Completes only after the child has finished adding conditions. The delegate's outputs
        ''' are ignored because the children change the list directly.
        ''' </summary>
        Private Sub OnConditionsEvaluated(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
            Me.OnCompleted(context)
        End Sub

    End Class

    ''' <summary>
    ''' Base class for activities performing atomic operations on condition lists.
    ''' </summary>
    Public MustInherit Class CombinedConditionListActivity
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Gets or sets an activity that operates on the condition list.
        ''' </summary>
        <Browsable(False)>
        Public Property BuildConditions As ConditionsDelegate

        ''' <summary>
        ''' Gets or sets a condition list to be updated.
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("ConditionList to update")>
        Public Property Conditions As New InArgument(Of Api.ConditionList)(New VisualBasicValue(Of ConditionList)("Conditions"))

        ''' <summary>
        ''' Gets or sets a condition list as result of the derived class' execution.
        ''' </summary>
        <Category("Output")>
        <Description("Returns the resulting condition list.")>
        Public Property Result As OutArgument(Of Api.ConditionList)

        ''' <summary>
        ''' Each subclass supplies this value, and it fixes the mode of the nested list created in
        ''' Execute.
        ''' </summary>
        Protected MustOverride ReadOnly Property Mode As Api.ConditionListMode

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            ' The nested list is separate from the input Conditions list and only becomes part of
            ' it in OnCompleted, after the delegate has filled it. For example, an OrConditions
            ' inside a builder whose list L0 is in And mode creates a list L1 in Or mode. Its
            ' children add to L1, and then L1 is added to L0 as a single condition.
            Dim newList As New Api.ConditionList
            newList.Mode = Mode
            Result.Set(context, newList)

            If Me.BuildConditions IsNot Nothing AndAlso Me.BuildConditions.Handler IsNot Nothing Then
                Dim p = New Dictionary(Of String, Object)
                p("Conditions") = newList
                context.ScheduleDelegate(BuildConditions, p, AddressOf Me.OnConditionsEvaluated)
                Return
            End If
            Me.OnCompleted(context)
        End Sub

        Private Sub OnConditionsEvaluated(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
            Me.OnCompleted(context)
        End Sub

        ''' <summary>
        ''' Runs on every completion path, including the disabled one from Execute, so it checks
        ''' IsEnabled again before touching the list. A missing input list is skipped here without
        ''' an error, whereas ConditionActivity throws in that case.
        ''' </summary>
        Protected Overrides Sub OnCompleted(context As NativeActivityContext)
            MyBase.OnCompleted(context)
            If Not Me.IsEnabled.[Get](context) Then
                Return
            End If
            Dim list = Me.Conditions.[Get](context)
            If list Is Nothing Then
                Return
            End If
            ' Adding the wrapper at completion instead of in Execute means it enters the outer
            ' list only after all of its children have run.
            list.Add(Me.CreateCondition(context))
        End Sub

        Protected Function CreateCondition(context As NativeActivityContext) As SolbeLia.ObveVik.Activities.Api.Condition
            ' Wraps the same list object stored in Result, so it includes every condition the
            ' children added.
            Return New ConditionListCondition(Me.Result.Get(context))
        End Function

    End Class

    <ActivityGroup("Conditions")>
    Public Class AndConditions
        Inherits CombinedConditionListActivity

        Protected Overrides ReadOnly Property Mode As Api.ConditionListMode
            Get
                Return Api.ConditionListMode.And
            End Get
        End Property

    End Class

    <ActivityGroup("Conditions")>
    Public Class OrConditions
        Inherits CombinedConditionListActivity

        Protected Overrides ReadOnly Property Mode As Api.ConditionListMode
            Get
                Return Api.ConditionListMode.Or
            End Get
        End Property

    End Class

    <ActivityGroup("Conditions")>
    Public Class NotConditions
        Inherits CombinedConditionListActivity

        Protected Overrides ReadOnly Property Mode As Api.ConditionListMode
            Get
                Return Api.ConditionListMode.Not
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Adapts a whole ConditionList into a single condition so that lists can be nested inside
    ''' other lists.
    ''' </summary>
    Public Class ConditionListCondition
        Inherits SolbeLia.ObveVik.Activities.Api.Condition

        Private _conditionList As ConditionList

        Friend Sub New(conditionList As ConditionList)
            _conditionList = conditionList
        End Sub

        ''' <summary>
        ''' Defers entirely to the wrapped list, so evaluation uses that list's mode and its
        ''' contents at evaluation time, not at the moment it was wrapped.
        ''' </summary>
        Public Overrides Function AppliesTo(source As Api.IVariableSource) As Boolean
            Return _conditionList.AppliesTo(source)
        End Function

    End Class

    ''' <summary>
    ''' Base class for condition activities.
    ''' </summary>
    Public MustInherit Class ConditionActivity
        Inherits ObveVikActivityBase

        ''' <summary>
        ''' Defines the condition list to operate on.
        ''' </summary>
        <RequiredArgument>
        <Category("Input")>
        <Description("Condition list to update.")>
        Public Property Conditions As New InArgument(Of Api.ConditionList)(New VisualBasicValue(Of ConditionList)("Conditions"))

        ''' <summary>
        ''' Called once per enabled execution. The returned condition is appended to the end of the
        ''' input list.
        ''' </summary>
        Protected MustOverride Function CreateCondition(context As NativeActivityContext) As Api.Condition

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)

            If Not Me.IsEnabled.Get(context) Then
                Me.OnCompleted(context)
                Return
            End If

            Dim list = Me.Conditions.Get(context)
            If list Is Nothing Then
                ' Unlike the combined activities, a leaf activity with no list throws instead of
                ' skipping.
                Throw New ArgumentException("Conditions is not set.")
            End If

            list.Add(Me.CreateCondition(context))
            Me.OnCompleted(context)
        End Sub

    End Class

    ''' <summary>
    ''' Builds conditions of type T by reflection and passes the current mode section's
    ''' classifications as the only constructor argument. T must have a public constructor that
    ''' accepts that value, or Activator.CreateInstance throws at run time.
    ''' </summary>
    Public Class ConditionActivity(Of T As Api.Condition)
        Inherits ConditionActivity

        Protected Overrides Function CreateCondition(context As NativeActivityContext) As SolbeLia.ObveVik.Activities.Api.Condition
            Dim cw = Me.GetObveVik(context)
            Return DirectCast(Activator.CreateInstance(GetType(T), New Object() {cw.DocumentManagerMode.ModeSection.GetClassifications()}), Api.Condition)
        End Function

    End Class

    ''' <summary>
    ''' Adds a condition that holds for any variable source, and False below adds one that holds for
    ''' none. Both ignore the context and need no constructor arguments.
    ''' </summary>
    <ActivityGroup("Conditions")>
    <ToolboxBitmap(GetType([If]), "Help_32x32.png")>
    Public Class [True]
        Inherits ConditionActivity

        Protected Overrides Function CreateCondition(context As NativeActivityContext) As SolbeLia.ObveVik.Activities.Api.Condition
            Return New TrueCondition
        End Function

    End Class

    <ActivityGroup("Conditions")>
    <ToolboxBitmap(GetType([If]), "Help_32x32.png")>
    Public Class [False]
        Inherits ConditionActivity

        Protected Overrides Function CreateCondition(context As NativeActivityContext) As SolbeLia.ObveVik.Activities.Api.Condition
            Return New FalseCondition
        End Function

    End Class

    ''' <summary>
    ''' AppliesTo ignores the document it is given and returns True in every case.
    ''' </summary>
    Public Class TrueCondition
        Inherits Api.Condition

        Public Overrides Function AppliesTo(document As Api.IVariableSource) As Boolean
            Return True
        End Function

    End Class

    Public Class FalseCondition
        Inherits Api.Condition

        Public Overrides Function AppliesTo(document As Api.IVariableSource) As Boolean
            Return False
        End Function

    End Class

End Namespace
