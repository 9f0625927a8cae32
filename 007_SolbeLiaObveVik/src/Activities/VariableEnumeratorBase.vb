' Enumerators here supply the variable definitions that ForEachVariableActivityBase walks. The
' base class holds the host. Subclasses provide GetItems, and Items exposes it lazily.
' VariableDefinitionEnumerator walks all profile variables, optionally keeping only one group.
' TableViewColumnEnumerator walks a grid's columns and keeps only those bound to a variable.
Imports System.ComponentModel

Namespace SolbeLia.ObveVik.Activities

    Public MustInherit Class VariableEnumeratorBase

        Private ReadOnly _cw As ObveVikImplementation

        Friend Sub New(cw As ObveVikImplementation)
            _cw = cw
        End Sub

        Friend ReadOnly Property ObveVik As ObveVikImplementation
            Get
                Return _cw
            End Get
        End Property

        Public MustOverride Function GetItems() As IEnumerable(Of Api.IVariableDefinition)

        ''' <summary>
        ''' As an iterator, Items does not call GetItems until the first MoveNext. The profile or
        ''' grid is therefore read as the loop advances, not when the enumerator is created.
        ''' </summary>
        Public Iterator Function Items() As IEnumerable(Of Api.IVariableDefinition)
            For Each variableDefinition In GetItems()
                Yield variableDefinition
            Next
        End Function

    End Class

    Public Class VariableDefinitionEnumerator
        Inherits VariableEnumeratorBase

        Private ReadOnly _groupId As String

        Friend Sub New(cw As ObveVikImplementation, groupId As String)
            MyBase.New(cw)

            _groupId = groupId
        End Sub

        Public Overrides Iterator Function GetItems() As IEnumerable(Of Api.IVariableDefinition)
            For Each itm In ObveVik.DocumentManagerMode.Application.Profile.Root.Variables.AllVariables
                ' A null or empty group id disables filtering. With group id "A", only variables
                ' whose parent section has Id "A" are yielded.
                If Not String.IsNullOrEmpty(_groupId) AndAlso
                    itm.Parent.Id <> _groupId Then
                    Continue For
                End If
                ' Each variable gets a new wrapper, so two passes yield distinct objects over the
                ' same sections.
                Yield New VariableDefinition(itm)
            Next
        End Function

    End Class

    Public Class TableViewColumnEnumerator
        Inherits VariableEnumeratorBase

        Private ReadOnly _grid As ItemGridPresenter

        Friend Sub New(cw As ObveVikImplementation, grid As ItemGridPresenter)
            MyBase.New(cw)

            _grid = grid
        End Sub

        Public Overrides Iterator Function GetItems() As IEnumerable(Of Api.IVariableDefinition)

            For Each column In _grid.Columns.Values
                ' Columns that are not VariableColumnPresenter, and variable columns with no
                ' Variable set, are skipped. A grid with no such columns yields nothing and the
                ' loop completes at once.
                Dim varColumn = TryCast(column, VariableColumnPresenter)
                If varColumn Is Nothing OrElse
                    varColumn.ColumnDefinition.Variable Is Nothing Then
                    Continue For
                End If

                Yield New VariableDefinition(varColumn.ColumnDefinition.Variable)
            Next

        End Function

    End Class

End Namespace
