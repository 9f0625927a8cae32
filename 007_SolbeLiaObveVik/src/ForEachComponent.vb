' Runs three activity lists around the children of the current BomRow: BeforeComponents once with
' the row itself, ForEachComponent once per child, and AfterComponents once with the row again.
' The BomRow and VariableSource stacks carry the row in focus and are pushed and popped with this
' activity as owner. A workflow variable keeps the child enumerator between callbacks, and each
' step pops what the previous step pushed before pushing the next row.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Activities
Imports System.Activities.Statements
Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' A ForEachComponent activity visits each BomRow that is returned by its InitialValue expression, executing its Body for each. A BomRow is the current object of the iterator.
    ''' </summary>
    <Designer("SolbeLia.ObveVik.Activities.ForEachComponentDesigner, SolbeLia.ObveVik.Activities"), ToolboxBitmap(GetType(ForEachComponent), "Refresh_32x32.png")>
    Public Class ForEachComponent
        Inherits ActivityBase

#Region " Private Fields "
        Private _beforeComponents As New Sequence
        Private _forEachComponent As New Sequence
        Private _afterComponents As New Sequence
        ''' <summary>
        ''' Held in the workflow context rather than a field, so it belongs to one execution.
        ''' </summary>
        Private _enumerator As New Variable(Of IEnumerator(Of Api.BomRow))
#End Region

#Region " Properties "
        Public ReadOnly Property BeforeComponents() As Collection(Of Activity)
            Get
                Return _beforeComponents.Activities
            End Get
        End Property

        Public ReadOnly Property ForEachComponent() As Collection(Of Activity)
            Get
                Return _forEachComponent.Activities
            End Get
        End Property

        Public ReadOnly Property AfterComponents() As Collection(Of Activity)
            Get
                Return _afterComponents.Activities
            End Get
        End Property

#End Region

#Region " Methods "
        Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)

            metadata.AddImplementationVariable(_enumerator)
            metadata.AddImplementationChild(_beforeComponents)
            metadata.AddImplementationChild(_forEachComponent)
            metadata.AddImplementationChild(_afterComponents)
        End Sub

        ''' <summary>
        ''' When there is no current row or it has no children, nothing is scheduled.
        ''' </summary>
        Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
            Dim stacks As New ResourceStacks(context)
            Dim cw As Api.ObveVik = stacks.ObveVik.Peek
            If (cw) IsNot Nothing AndAlso (cw.CancellationToken.IsCancellationRequested) Then
                Return
            End If

            MyBase.Execute(context)

            Dim row As Api.BomRow = stacks.BomRow.Peek
            If (row IsNot Nothing) AndAlso (row.Children.Count > 0) Then
                ' The parent row is pushed a second time, so the before-list sees it as current.
                stacks.BomRow.Push(row, Me)
                stacks.VariableSource.Push(row, Me)

                context.ScheduleActivity(_beforeComponents, AddressOf BeforeComponentsFinished, AddressOf FaultHandler)
            End If
        End Sub

        Private Sub BeforeComponentsFinished(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)
            Dim stacks As New ResourceStacks(context)
            stacks.BomRow.Pop(Me)
            stacks.VariableSource.Pop(Me)

            ' After the pop, the top of the stack is the parent row again.
            Dim row As Api.BomRow = stacks.BomRow.Peek
            ' Placeholder entries that the first InternalExecute pops, keeping every pop matched
            ' with a push.
            stacks.BomRow.Push(Nothing, Me)
            stacks.VariableSource.Push(Nothing, Me)

            _enumerator.Set(context, row.Children.GetEnumerator)

            InternalExecute(context, Nothing)
        End Sub

        ''' <summary>
        ''' Completion is reported only from here, after the after-list.
        ''' </summary>
        Private Sub AfterComponentsFinished(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)
            Dim stacks As New ResourceStacks(context)
            stacks.BomRow.Pop(Me)
            stacks.VariableSource.Pop(Me)

            MyBase.OnCompleted(context, activity)
        End Sub

        ''' <summary>
        ''' Entered once with the placeholders on top, then as the completion callback after each
        ''' child. For two children it pops the placeholder and pushes child 1, pops child 1 and
        ''' pushes child 2, then pops child 2 and runs the after-list.
        ''' </summary>
        Private Sub InternalExecute(ByVal context As NativeActivityContext, ByVal activity As ActivityInstance)
            Dim stacks As New ResourceStacks(context)
            stacks.BomRow.Pop(Me)
            stacks.VariableSource.Pop(Me)

            Dim enumerator As IEnumerator(Of Api.BomRow) = _enumerator.Get(context)

            If enumerator.MoveNext Then

                stacks.BomRow.Push(enumerator.Current, Me)
                stacks.VariableSource.Push(enumerator.Current, Me)

                context.ScheduleActivity(_forEachComponent, AddressOf InternalExecute, AddressOf FaultHandler)
            ElseIf AfterComponents IsNot Nothing Then
                ' With every child popped, the top is the parent row again, which is pushed once
                ' more for the after-list.
                Dim row As Api.BomRow = stacks.BomRow.Peek
                If (row IsNot Nothing) AndAlso (row.Children.Count > 0) Then
                    Dim variables As New Dictionary(Of String, Object)

                    stacks.BomRow.Push(row, Me)
                    stacks.VariableSource.Push(row, Me)
                    context.ScheduleActivity(_afterComponents, AddressOf AfterComponentsFinished, AddressOf FaultHandler)
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
