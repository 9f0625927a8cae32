' Resolves an item table by its profile id and runs a child delegate with that table. The
' delegate's completion is wired to OnCompleted, so the activity ends when the body ends. A second
' activity clears a table, by default the one bound to the name ItemTable in the workflow's scope.
Imports System.Activities
Imports System.Activities.Validation
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities.Designers

Namespace SolbeLia.ObveVik.Activities

    <Designer("SolbeLia.ObveVik.Activities.UsingItemTableDesigner, SolbeLia.ObveVik.Activities")>
    <ActivityGroup("Table Items")>
    Public Class UsingItemTable
        Inherits ObveVikActivityBase

        <RequiredArgument>
        <Category("Input")>
        <Description("Id of the item table section in ObveVik profile.")>
        Public Property ItemTableRef As InArgument(Of String)

        <Browsable(False)>
        Public Property UseItemTable As ItemTableDelegate


        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then Return
            MyBase.Execute(context)
            If [IsEnabled].[Get](context) = False Then
                OnCompleted(context)
                Return
            End If

            Dim name = ItemTableRef.[Get](context)
            ' A missing or empty id throws before the host check, even when no host is present.
            If String.IsNullOrEmpty(name) Then
                Throw New ArgumentException("ItemTableRef is not defined.")
            End If

            If cw Is Nothing Then
                Throw New InvalidOperationException("ObveVik host is not available.")
            End If

            ' The table is looked up by the id from the ObveVik profile.
            Dim grid = cw.DocumentManagerMode.GetItemTable(name)

            If UseItemTable IsNot Nothing AndAlso UseItemTable.Handler IsNot Nothing Then
                Dim args = New Dictionary(Of String, Object)
                ' The key must match the delegate's ItemTable argument name for the handler to
                ' receive the table.
                args("ItemTable") = grid
                ' OnCompleted is passed as the completion callback, so this activity stays running
                ' until the delegate body finishes.
                context.ScheduleDelegate(UseItemTable, args, AddressOf Me.OnCompleted)
            Else
                ' With no handler, the table is still looked up, but the activity completes right
                ' away.
                OnCompleted(context)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Gives the body of UsingItemTable one in-argument holding the resolved table.
    ''' </summary>
    Public Class ItemTableDelegate : Inherits ActivityDelegate
        Public Property ItemTable As DelegateInArgument(Of IItemTable)
    End Class


    ''' <summary>
    ''' Clear contents of an item table
    ''' </summary>
    <ActivityGroup("Table Items")>
    Public Class ClearItemTable
        Inherits ObveVikActivityBase

        <RequiredArgument>
        <Category("Input")>
        <Description("Item table to update.")>
        Public Property ItemTable As New InArgument(Of IItemTable)(New VisualBasicValue(Of IItemTable)("ItemTable"))

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim cw = GetObveVik(context)
            If cw IsNot Nothing AndAlso cw.IsCancellationRequested Then Return
            MyBase.Execute(context)
            If [IsEnabled].[Get](context) = False Then
                OnCompleted(context)
                Return
            End If

            ' The value is used as an ItemGridPresenter, and ClearItems empties it at once before
            ' the activity completes.
            Dim grid As ItemGridPresenter = ItemTable.Get(context)
            grid.ClearItems()
            MyBase.OnCompleted(context)
        End Sub
    End Class


End Namespace
