' Workflow activity that runs its body once for each variable definition bound to a column of an
' item table. If no table is supplied, it falls back to the grid of the active table view tab, or
' to a dummy grid when there is no presenter. The chosen grid goes to a TableViewColumnEnumerator,
' and the base class drives the loop.
Option Strict On
Option Explicit On

Imports System.Activities
Imports System.Activities.Validation
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    <Api.ActivityGroup("Iterate Variables")>
    Public Class ForEachTableViewColumn
        Inherits ForEachVariableActivityBase

        <RequiredArgument, Category("Input"), Description("Item table whose columns should be enumerated.")>
        Public Property ItemTable() As InArgument(Of Api.IItemTable)

        Protected Overrides Function CreateEnumerator(context As NativeActivityContext) As VariableEnumeratorBase
            Dim cw = GetObveVik(context)
            ' DirectCast passes Nothing through unchanged but throws if the supplied table is not
            ' an ItemGridPresenter.
            Dim grid = DirectCast(Me.ItemTable.Get(context), ItemGridPresenter)

            If grid Is Nothing Then
                If cw.DocumentManagerMode.Presenter Is Nothing OrElse
                    cw.DocumentManagerMode.Presenter.TableViewPresenter Is Nothing Then
                    grid = cw.DocumentManagerMode.DummyItemGrid()
                Else
                    grid = DirectCast(cw.DocumentManagerMode.Presenter.TableViewPresenter.ActiveTab, ItemTabPresenter).ContentPresenter
                End If
            End If
            ' Returning Nothing makes the base class complete at once without iterating.
            If grid Is Nothing Then
                Return Nothing
            Else
                Return New TableViewColumnEnumerator(cw, grid)
            End If
        End Function

    End Class

End Namespace
