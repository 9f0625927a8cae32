' Defines generic list activities that share one template. Execute checks cancellation and
' IsEnabled, reads the list, asks the subclass for an item with GetItem and hands both to
' UpdateList. Add, remove and clear fill in those two steps. A separate activity refreshes the
' application's cached lists.
Imports System.Activities
Imports System.Activities.Validation
Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities.Designers

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' A delegate type whose only argument is the list, of any type T.
    ''' </summary>
    Public Class UseListDelegate(Of T) : Inherits ActivityDelegate
        Public Property List As DelegateInArgument(Of T)
    End Class

    Public MustInherit Class AddRemoveListItemBase(Of T)
        Inherits ObveVikActivityBase

        <RequiredArgument>
        <Category("Input")>
        <Description("List to update.")>
        Public Property List As New InArgument(Of List(Of T))(New VisualBasicValue(Of List(Of T))("List"))

        Protected MustOverride Function GetItem(context As NativeActivityContext) As T

        Protected MustOverride Sub UpdateList(c As NativeActivityContext, list As List(Of T), item As T)

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            ' Cancellation is checked only when a host is found; with no host, execution goes on.
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then Return
            MyBase.Execute(context)
            If [IsEnabled].[Get](context) = False Then
                OnCompleted(context)
                Return
            End If

            Dim l = List.[Get](context)
            ' A null list is not an error: nothing is changed and the activity still completes.
            If l IsNot Nothing Then
                ' The item is read only when there is a list. ClearList returns Nothing here and
                ' ignores it.
                Dim item = GetItem(context)
                UpdateList(context, l, item)
            End If
            OnCompleted(context)
        End Sub
    End Class

    Public MustInherit Class AddListItemBase(Of T)
        Inherits AddRemoveListItemBase(Of T)

        Protected Overrides Sub UpdateList(c As NativeActivityContext, list As List(Of T), item As T)
            list.Add(item)
        End Sub
    End Class

    <ActivityGroup("Collections")>
    Public Class AddListItem(Of T)
        Inherits AddListItemBase(Of T)
        <RequiredArgument>
        <Category("Input")>
        <Description("Item to add to list.")>
        Public Property Item As New InArgument(Of T)(New VisualBasicValue(Of T)())

        Protected Overrides Function GetItem(context As NativeActivityContext) As T
            Return Me.Item.[Get](context)
        End Function
    End Class

    <ActivityGroup("Collections")>
    Public Class RemoveListItem(Of T)
        Inherits AddRemoveListItemBase(Of T)

        <RequiredArgument>
        <Category("Input")>
        <Description("Item to remove from list.")>
        Public Property Item As InArgument(Of T)

        Protected Overrides Sub UpdateList(c As NativeActivityContext, list As List(Of T), item As T)
            ' Removes only the first equal element, as List.Remove does, and does nothing if the
            ' item is absent.
            list.Remove(item)
        End Sub

        Protected Overrides Function GetItem(context As NativeActivityContext) As T
            Return Me.Item.[Get](context)
        End Function
    End Class

    <ActivityGroup("Collections")>
    Public Class ClearList(Of T)
        Inherits AddRemoveListItemBase(Of T)
        ''' <summary>
        ''' The whole list is emptied. The item passed in is ignored.
        ''' </summary>
        Protected Overrides Sub UpdateList(c As NativeActivityContext, list As List(Of T), item As T)
            list.Clear()
        End Sub

        Protected Overrides Function GetItem(context As NativeActivityContext) As T
            Return Nothing
        End Function
    End Class

    <ActivityGroup("Lists")>
    Public Class UpdateLists
        Inherits ObveVikActivityBase

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then Return
            MyBase.Execute(context)
            ' Refreshes the cached lists in UserBehavior mode, stopping on the ObveVik
            ' cancellation token.
            cw.DocumentManagerMode.Application.SynchronizeCache(cw.CancellationToken, ListSynchronizationMode.UserBehavior)
            MyBase.OnCompleted(context)
        End Sub
    End Class

End Namespace
