' Walks a bill of materials from a root row and runs one of five sequences for each event the walk
' yields: start or end of the main assembly, start or end of a subassembly, or a component. The
' DocumentEnumerator and its iterator are kept in workflow variables. InternalExportComponent is
' both the first step and the completion callback of every scheduled sequence, so each call pops
' the rows pushed for the previous event, advances the iterator once and schedules the matching
' sequence. The walk ends when the iterator is exhausted or cancellation is requested.
Imports System.Activities
Imports System.Activities.Statements
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik
    <Designer("SolbeLia.ObveVik.Activities.ReadBomDesigner, SolbeLia.ObveVik.Activities"), ToolboxBitmap(GetType(ReadBom), "Refresh_32x32.png")>
    Public Class ReadBom
        Inherits ActivityBase

        Private ReadOnly _forEachComponent As New Statements.Sequence
        Private ReadOnly _startMainAssembly As New Statements.Sequence
        Private ReadOnly _startSubAssembly As New Statements.Sequence
        Private ReadOnly _endSubAssembly As New Statements.Sequence
        Private ReadOnly _endMainAssembly As New Statements.Sequence


        ''' <summary>
        ''' Created on the first InternalExportComponent call and reused after that, because each
        ''' callback re-enters that method and must resume the same iteration.
        ''' </summary>
        Private ReadOnly _enumerator As New Variable(Of Global.SolbeLia.ObveVik.Activities.DocumentEnumerator)
        Private ReadOnly _iterator As New Variable(Of IEnumerator(Of Global.SolbeLia.ObveVik.Activities.DocumentEnumerator.DocumentEnumeratorResult))
        Private ReadOnly _bom As New Variable(Of BomRow)

        Public ReadOnly Property ForEachComponent As Collection(Of Activity)
            Get
                Return _forEachComponent.Activities
            End Get
        End Property

        Public ReadOnly Property StartMainAssembly As Collection(Of Activity)
            Get
                Return _startMainAssembly.Activities
            End Get
        End Property

        Public ReadOnly Property StartSubAssembly As Collection(Of Activity)
            Get
                Return _startSubAssembly.Activities
            End Get
        End Property

        Public ReadOnly Property EndSubAssembly As Collection(Of Activity)
            Get
                Return _endSubAssembly.Activities
            End Get
        End Property

        Public ReadOnly Property EndMainAssembly As Collection(Of Activity)
            Get
                Return _endMainAssembly.Activities
            End Get
        End Property

        ''' <summary>
        ''' Passed to the DocumentEnumerator constructor, which decides what the walk covers.
        ''' </summary>
        Public Property TopLevelOnly As Boolean

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            metadata.AddImplementationVariable(_iterator)
            metadata.AddImplementationVariable(_enumerator)
            metadata.AddImplementationVariable(_bom)
            metadata.AddImplementationChild(_forEachComponent)
            metadata.AddImplementationChild(_startMainAssembly)
            metadata.AddImplementationChild(_startSubAssembly)
            metadata.AddImplementationChild(_endSubAssembly)
            metadata.AddImplementationChild(_endMainAssembly)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim resources = New ResourceStacks(context)
            Dim cw As ObveVik.Api.ObveVik = resources.ObveVik.Peek()

            ' Cancelled before starting: it returns without MyBase.Execute and without pushing
            ' anything.
            If cw IsNot Nothing AndAlso cw.CancellationToken.IsCancellationRequested Then
                Return
            End If

            MyBase.Execute(context)
            ' These Nothing placeholders give the first InternalExportComponent call something to
            ' pop, so one pair of entries owned by this activity sits on the stacks at a time.
            resources.VariableSource.Push(Nothing, Me)
            resources.BomRow.Push(Nothing, Me)
            InternalExportComponent(context, Nothing)
        End Sub

        Private Sub InternalExportComponent(context As NativeActivityContext, instance As ActivityInstance)
            Dim resources = New ResourceStacks(context)

            ' Removes the rows of the event whose sequence just finished, or the placeholders on
            ' the first call.
            resources.VariableSource.Pop(Me)
            resources.BomRow.Pop(Me)

            Dim cw As ObveVik.Api.ObveVik = resources.ObveVik.Peek()
            ' Cancellation is checked between events, after the pops, so the activity completes
            ' with its stacks balanced.
            If cw.CancellationToken.IsCancellationRequested Then
                MyBase.OnCompleted(context, instance)
                Return
            End If

            Dim enumerator As DocumentEnumerator = _enumerator.Get(context)

            If enumerator Is Nothing Then
                Dim row As ObveVik.Api.BomRow = cw.CreateRootRow()

                ' With no root row the method returns at once and no sequence is scheduled.
                If row Is Nothing Then
                    Return
                End If

                ' Stored so the root row stays reachable across callbacks.
                _bom.Set(context, row)

                enumerator = New DocumentEnumerator(cw, row, TopLevelOnly)
                _enumerator.Set(context, enumerator)
            End If

            Dim iterator As IEnumerator(Of DocumentEnumerator.DocumentEnumeratorResult) = _iterator.Get(context)
            If iterator Is Nothing Then
                iterator = enumerator.Components()
                _iterator.Set(context, iterator)
            End If

            ' An exception from MoveNext is sent to cw.Notify and the loop tries the next element,
            ' so a failing element is reported and skipped. Exit Do leaves only when an element is
            ' available; a False result completes the activity and returns.
            Do
                Try
                    If iterator.MoveNext() Then
                        Exit Do
                    End If
                    'End of the loop.
                    MyBase.OnCompleted(context, instance)
                Catch ex As Exception
                    cw.Notify(ex.Message)
                    Continue Do
                End Try
                Return
            Loop

            ' Each branch pushes the same row on VariableSource and BomRow, so activities in the
            ' scheduled sequence see it as both the current row and the variable source. Assembly
            ' events carry ParentRow; components carry ChildRow.
            Select Case iterator.Current.Type
                Case DocumentEnumerator.DocumentEnumeratorResultType.StartMainAssembly
                    resources.VariableSource.Push(iterator.Current.ParentRow, Me)
                    resources.BomRow.Push(iterator.Current.ParentRow, Me)

                    If Me.StartMainAssembly Is Nothing Then
                        InternalExportComponent(context, instance)
                    Else
                        ' On completion InternalExportComponent is re-entered, pops this pair and
                        ' advances; faults go to FaultHandler.
                        context.ScheduleActivity(_startMainAssembly, AddressOf InternalExportComponent, AddressOf FaultHandler)
                    End If
                Case DocumentEnumerator.DocumentEnumeratorResultType.StartSubAssembly
                    resources.VariableSource.Push(iterator.Current.ParentRow, Me)
                    resources.BomRow.Push(iterator.Current.ParentRow, Me)

                    If Me.StartSubAssembly Is Nothing Then
                        InternalExportComponent(context, instance)
                    Else
                        context.ScheduleActivity(_startSubAssembly, AddressOf InternalExportComponent, AddressOf FaultHandler)
                    End If
                Case DocumentEnumerator.DocumentEnumeratorResultType.EndSubAssembly
                    resources.VariableSource.Push(iterator.Current.ParentRow, Me)
                    resources.BomRow.Push(iterator.Current.ParentRow, Me)

                    If Me.EndSubAssembly Is Nothing Then
                        InternalExportComponent(context, instance)
                    Else
                        context.ScheduleActivity(_endSubAssembly, AddressOf InternalExportComponent, AddressOf FaultHandler)
                    End If
                Case DocumentEnumerator.DocumentEnumeratorResultType.EndMainAssembly
                    resources.VariableSource.Push(iterator.Current.ParentRow, Me)
                    resources.BomRow.Push(iterator.Current.ParentRow, Me)

                    If Me.EndMainAssembly Is Nothing Then
                        InternalExportComponent(context, instance)
                    Else
                        context.ScheduleActivity(_endMainAssembly, AddressOf InternalExportComponent, AddressOf FaultHandler)
                    End If
                Case DocumentEnumerator.DocumentEnumeratorResultType.Component
                    resources.VariableSource.Push(iterator.Current.ChildRow, Me)
                    resources.BomRow.Push(iterator.Current.ChildRow, Me)

                    If Me.ForEachComponent Is Nothing Then
                        InternalExportComponent(context, instance)
                    Else
                        context.ScheduleActivity(_forEachComponent, AddressOf InternalExportComponent, AddressOf FaultHandler)
                    End If
            End Select
        End Sub


    End Class
End Namespace
