' Sets a variable on the current item, taking both the variable's name and its value from text
' composed by child activities. Execute needs a current BOM row; it pushes a builder and runs
' ComposeItemIdActivities to build the name. OnIdCompleted pops that builder, pushes a second one
' and runs Activities to build the value. OnCompleted pops the second builder, reads both texts,
' and assigns the value to the named variable of the item on top of the Item stack.
Imports System.Activities
Imports System.Activities.Statements
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik
    <Designer("SolbeLia.ObveVik.Activities.CreateItemDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetItemProperty
        Inherits ActivityBase
        Private ReadOnly _composeId As New Sequence()
        Private ReadOnly _innerSequence As New Sequence()

        ''' <summary>
        ''' Both builders live in workflow variables so OnCompleted can read the name and the value
        ''' after the phases that filled them.
        ''' </summary>
        Private ReadOnly _idBuilder As New Variable(Of StringBuilderWrapper)
        Private ReadOnly _contentBuilder As New Variable(Of StringBuilderWrapper)

        Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationChild(_composeId)
            metadata.AddImplementationChild(_innerSequence)
            metadata.AddImplementationVariable(_idBuilder)
            metadata.AddImplementationVariable(_contentBuilder)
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
            Dim row As BomRow = resources.BomRow.Peek()

            ' Without a current row the activity returns before MyBase.Execute and runs neither
            ' sequence.
            If row Is Nothing Then
                Return
            End If

            Dim parentRow = resources.BomRow.Peek()

            If parentRow Is Nothing Then
                Return
            End If

            MyBase.Execute(context)
            Dim stringBuilder As New StringBuilderWrapper
            _idBuilder.Set(context, stringBuilder)
            resources.StringBuilder.Push(stringBuilder, Me)
            context.ScheduleActivity(Me._composeId, AddressOf OnIdCompleted)
        End Sub

        Protected Sub OnIdCompleted(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)
            Dim resources = New ResourceStacks(context)
            Dim stringBuilders = resources.StringBuilder
            stringBuilders.Pop(Me)
            ' A second, empty builder keeps the value's text apart from the name.
            Dim stringBuilder As New StringBuilderWrapper
            _contentBuilder.Set(context, stringBuilder)
            resources.StringBuilder.Push(stringBuilder, Me)
            context.ScheduleActivity(Me._innerSequence, AddressOf OnCompleted)
        End Sub

        Protected Overrides Sub OnCompleted(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)
            Dim resources = New ResourceStacks(context)
            Dim stringBuilders = resources.StringBuilder
            stringBuilders.Pop(Me)

            Dim idBuilder As StringBuilderWrapper = _idBuilder.Get(context)
            Dim itemId = idBuilder.ToString()
            idBuilder.Dispose()

            Dim contentBuilder As StringBuilderWrapper = _contentBuilder.Get(context)
            Dim content = contentBuilder.ToString()
            contentBuilder.Dispose()

            ' An empty name sets nothing. For example, name text "Length" with value text "250"
            ' sets Variable("Length").Value to "250" on the top item, which inside CreateItem is
            ' the new item or its reference.
            If (Not String.IsNullOrEmpty(itemId)) Then
                Dim item = resources.Item.Peek()
                item.Variable(itemId).Value = content
            End If

            MyBase.OnCompleted(context, activity)
        End Sub
    End Class
End Namespace
