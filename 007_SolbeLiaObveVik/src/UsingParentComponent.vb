' Runs a body of activities with the parent of the current BOM row as the current row and variable
' source, then restores the previous state. Execute pushes the parent on both stacks and schedules
' the body with OnCompleted as its callback, and OnCompleted pops both stacks before completing.
Imports System.Activities
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik
    <Designer("SolbeLia.ObveVik.Activities.UsingParentComponentDesigner, SolbeLia.ObveVik.Activities")>
    Public Class UsingParentComponent
        Inherits ActivityBase

        Private ReadOnly _innerSequence As New Statements.Sequence()

        Public ReadOnly Property Activities() As Collection(Of Activity)
            Get
                Return _innerSequence.Activities
            End Get
        End Property

        Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationChild(_innerSequence)
        End Sub

        Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
            MyBase.Execute(context)
            Dim bom As BomRow
            Dim resources = New ResourceStacks(context)
            bom = resources.BomRow.Peek()

            ' With no current row, or a row without a parent, the activity returns without pushing
            ' or scheduling, so the OnCompleted pops never run for it.
            If bom Is Nothing OrElse bom.Parent Is Nothing Then
                Return
            End If

            MyBase.Execute(context)
            ' The row and the variable source move together, so lookups in the body resolve
            ' against the parent.
            resources.BomRow.Push(bom.Parent, Me)
            resources.VariableSource.Push(bom.Parent, Me)
            context.ScheduleActivity(_innerSequence, AddressOf OnCompleted)
        End Sub

        Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
            Dim resources = New ResourceStacks(context)
            resources.BomRow.Pop(Me)
            resources.VariableSource.Pop(Me)
            MyBase.OnCompleted(context, activity)
        End Sub

    End Class
End Namespace
