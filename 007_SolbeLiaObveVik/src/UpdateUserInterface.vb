' Workflow activity that walks the profile user-interface element tree of the current ObveVik
' document and runs one of three user-defined sequences for each step. UserInterfaceEnumerator
' yields StartParent, Child and EndParent steps. For each step InternalExecute pushes the step's
' element and a ProfileElementNotifier onto the resource stacks, schedules the matching sequence
' and names itself as the completion callback, which pops both and advances. Execute pushes
' Nothing placeholders so the first InternalExecute's pops balance, and the walk ends through
' OnCompleted when the steps run out or cancellation is requested.
Imports SolbeLia.Library.Activities.ActivityMapping
Imports SolbeLia.ObveVik.Activities
Imports System.Activities
Imports System.Activities.Statements
Imports System.Collections.ObjectModel
Imports System.ComponentModel.Composition
Imports System.ComponentModel
Imports System.Windows.Markup

Namespace SolbeLia.ObveVik
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.UpdateUserInterfaceDesigner, SolbeLia.ObveVik.Activities")>
    Public Class UpdateUserInterface
        Inherits ActivityBase


        Private _startParent As New Sequence
        Private _child As New Sequence
        Private _endParent As New Sequence
        ''' <summary>
        ''' Kept in workflow variables so the iterator position survives across the completion
        ''' callbacks of each run.
        ''' </summary>
        Private _enumerator As New Variable(Of UserInterfaceEnumerator)
        Private _iterator As New Variable(Of IEnumerator(Of UserInterfaceEnumerator.UserInterfaceEnumeratorResult))

        Public ReadOnly Property StartParent As Collection(Of Activity)
            Get
                Return _startParent.Activities
            End Get
        End Property

        Public ReadOnly Property Child As Collection(Of Activity)
            Get
                Return _child.Activities
            End Get
        End Property
        Public ReadOnly Property EndParent As Collection(Of Activity)
            Get
                Return _endParent.Activities
            End Get
        End Property
        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)

            metadata.AddImplementationChild(_startParent)
            metadata.AddImplementationChild(_child)
            metadata.AddImplementationChild(_endParent)

            metadata.AddImplementationVariable(_enumerator)

            metadata.AddImplementationVariable(_iterator)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)

            Dim a As Api.ObveVik
            Dim resources As New ResourceStacks(context)

            a = resources.ObveVik.Peek
            ' Returns before pushing anything, so a missing or cancelled ObveVik leaves the
            ' stacks untouched.
            If a Is Nothing OrElse a.CancellationToken.IsCancellationRequested Then Return

            ' A missing document manager presenter or profile UI also ends the activity before
            ' anything is pushed.
            Dim managerMode = a.DocumentManagerMode.Presenter
            If managerMode Is Nothing Then Return

            Dim ui = TryCast(managerMode.ProfileUserInterface, ProfileUserInterfacePresenter)
            If ui Is Nothing Then Return

            Dim enumerator As New UserInterfaceEnumerator(ui)
            _enumerator.Set(context, enumerator)
            _iterator.Set(context, enumerator.UiElements.GetEnumerator)

            ' Placeholders for the unconditional pops at the top of InternalExecute on its first
            ' call.
            resources.ProfileElementPresenter.Push(Nothing, Me)
            resources.Notifier.Push(Nothing, Me)

            ' Called directly for the first step, with no completed child instance.
            InternalExecute(context, Nothing)

        End Sub
        Private Sub InternalExecute(context As NativeActivityContext, instance As ActivityInstance)
            Dim a As Api.ObveVik
            Dim resources As New ResourceStacks(context)

            ' Removes what the previous step, or Execute, pushed, so at most one entry per stack
            ' belongs to this activity at a time.
            resources.ProfileElementPresenter.Pop(Me)
            resources.Notifier.Pop(Me)

            a = resources.ObveVik.Peek
            ' Checked between steps, so cancellation stops the walk at the next element boundary
            ' instead of finishing the tree.
            If a.CancellationToken.IsCancellationRequested Then
                OnCompleted(context, instance)
                Return
            End If

            Dim iterator = _iterator.Get(context)

            ' Example: a single top-level element A without children yields StartParent(A),
            ' Child(A), EndParent(A), so _startParent, _child and _endParent each run once with A
            ' on the stacks, then MoveNext returns False and the activity completes.
            If iterator.MoveNext Then
                Select Case iterator.Current.Type
                    Case UserInterfaceEnumerator.UserInterfaceEnumeratorResultType.StartParent
                        Dim notifier As New ProfileElementNotifier(iterator.Current.Parent)
                        resources.Notifier.Push(notifier, Me)
                        resources.ProfileElementPresenter.Push(iterator.Current.Parent, Me)
                        ' No fault callback is passed, so a fault in the scheduled sequence
                        ' propagates to the parent instead of returning to InternalExecute.
                        context.ScheduleActivity(_startParent, AddressOf InternalExecute)
                    Case UserInterfaceEnumerator.UserInterfaceEnumeratorResultType.Child
                        Dim notifier As New ProfileElementNotifier(iterator.Current.Child)
                        resources.Notifier.Push(notifier, Me)
                        resources.ProfileElementPresenter.Push(iterator.Current.Child, Me)
                        context.ScheduleActivity(_child, AddressOf InternalExecute)
                    Case UserInterfaceEnumerator.UserInterfaceEnumeratorResultType.EndParent
                        Dim notifier As New ProfileElementNotifier(iterator.Current.Parent)
                        resources.Notifier.Push(notifier, Me)
                        resources.ProfileElementPresenter.Push(iterator.Current.Parent, Me)
                        context.ScheduleActivity(_endParent, AddressOf InternalExecute)
                End Select
            Else
                OnCompleted(context, instance)
            End If

        End Sub

        ''' <summary>
        ''' Notifier pushed for the length of one step, holding the element that step concerns.
        ''' </summary>
        Public Class ProfileElementNotifier
            Implements Api.INotifier


            Private _parent As UserInterfaceElementPresenter

            Friend Sub New(parent As UserInterfaceElementPresenter)
                _parent = parent
            End Sub

            Public Async Sub Notify(message As String) Implements Api.INotifier.Notify

            End Sub
        End Class
    End Class

End Namespace
