' Builds an item id from child activities, creates an item for the current BOM row with that id,
' and runs a body of activities with the item as the current item and variable source. Execute
' pushes a fresh string builder and runs ComposeItemIdActivities. OnIdCompleted pops the builder,
' creates the item and pushes either the item or a reference linking it to the enclosing item,
' then runs Activities. OnCompleted pops both stacks. CurrentItemId appends the current item's Id
' to whichever string builder is on top.
Imports System.Activities
Imports System.Activities.Statements
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik
    <Designer("SolbeLia.ObveVik.Activities.CreateItemDesigner, SolbeLia.ObveVik.Activities")>
    Public Class CreateItem
        Inherits ActivityBase

        Private ReadOnly _composeId As New Sequence()
        Private ReadOnly _innerSequence As New Sequence()

        ''' <summary>
        ''' Kept in a workflow variable so the same builder can be reached from both Execute and the
        ''' OnIdCompleted callback of this activity instance.
        ''' </summary>
        Private ReadOnly _idBuilder As New Variable(Of StringBuilderWrapper)

        ''' <summary>
        ''' Copied onto the created item, or onto the reference when one is made.
        ''' </summary>
        Public Property VariableValueSource As VariableValueSource = VariableValueSource.Context

        Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationChild(_composeId)
            metadata.AddImplementationChild(_innerSequence)
            metadata.AddImplementationVariable(_idBuilder)
        End Sub

        Public ReadOnly Property ComposeItemIdActivities As Collection(Of Activity)
            Get
                Return _composeId.Activities
            End Get
        End Property

        Public ReadOnly Property Activities() As Collection(Of Activity)
            Get
                Return _innerSequence.Activities
            End Get
        End Property

        Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
            Dim resources = New ResourceStacks(context)
            MyBase.Execute(context)
            Dim stringBuilder As New StringBuilderWrapper
            _idBuilder.Set(context, stringBuilder)
            ' Appending children such as CurrentItemId or GenerateFileName write to the top of
            ' this stack, so the id is their output joined in sequence order.
            resources.StringBuilder.Push(stringBuilder, Me)
            context.ScheduleActivity(Me._composeId, AddressOf OnIdCompleted)
        End Sub

        Protected Sub OnIdCompleted(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)
            Dim resources = New ResourceStacks(context)
            Dim stringBuilders = resources.StringBuilder
            ' Popped before the body runs, so appends inside Activities reach an outer builder,
            ' not this one.
            stringBuilders.Pop(Me)

            Dim stringBuilder As StringBuilderWrapper = _idBuilder.Get(context)
            Dim itemId = stringBuilder.ToString()
            stringBuilder.Dispose()

            Dim cw = resources.ObveVik.Peek()
            Dim itemGridPresenter = resources.ItemTable.Peek()
            Dim currentBomrow = GetCurrentBomrow(context)

            ' Nothing is pushed on both stacks even though no item is made, because OnCompleted
            ' always pops one entry from each; without these pushes it would pop entries owned by
            ' an enclosing activity.
            If currentBomrow Is Nothing Then
                resources.Item.Push(Nothing, Me)
                resources.VariableSource.Push(Nothing, Me)
                OnCompleted(context, Nothing)
                Return
            End If

            ' Read before anything is pushed, so this is the item of an enclosing CreateItem, or
            ' Nothing at top level.
            Dim existingItem = resources.Item.Peek()

            Dim item = itemGridPresenter.CreateItem(itemId, currentBomrow)

            ' When CreateItem returns the very instance already on top, the body is skipped and
            ' Nothing placeholders keep the pops balanced.
            If item Is existingItem Then
                resources.Item.Push(Nothing, Me)
                resources.VariableSource.Push(Nothing, Me)
                OnCompleted(context, Nothing)
                Return
            End If

            item.ValueSource = Me.VariableValueSource

            If existingItem Is Nothing Then
                resources.Item.Push(item, Me)
                resources.VariableSource.Push(item, Me)
            Else

                ' Nested case: the new item is tied to the enclosing item through a reference
                ' object, and the body sees the reference rather than the bare item.
                Dim itemReference = itemGridPresenter.CreateItemReference(existingItem, item)
                itemReference.ValueSource = Me.VariableValueSource
                resources.Item.Push(itemReference, Me)
                resources.VariableSource.Push(itemReference, Me)
            End If


            context.ScheduleActivity(Me._innerSequence, AddressOf OnCompleted)
        End Sub

        Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
            Dim resources = New ResourceStacks(context)
            resources.Item.Pop(Me)
            resources.VariableSource.Pop(Me)
            MyBase.OnCompleted(context, activity)
        End Sub
    End Class

    ''' <summary>
    ''' Inside the ComposeItemIdActivities of a nested CreateItem, the new item is not yet pushed,
    ''' so this appends the enclosing item's Id. For example, outer Id "A1" followed by a child
    ''' appending "-02" gives the id "A1-02". Nothing is appended when either stack top is Nothing.
    ''' </summary>
    Public Class CurrentItemId
        Inherits ActivityBase

        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)
            Dim resources = New ResourceStacks(context)
            Dim stringBuilder As IStringBuilder = resources.StringBuilder.Peek()

            If stringBuilder IsNot Nothing Then
                Dim item = resources.Item.Peek()

                If item IsNot Nothing Then
                    stringBuilder.Append(item.Id)
                End If
            End If
        End Sub
    End Class
End Namespace
