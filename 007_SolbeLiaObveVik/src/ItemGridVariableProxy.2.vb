' Binds a variable proxy to one grid cell by pairing a row presenter with a column presenter. The
' row is the proxy's variable source, and the column supplies the value source. The proxy follows
' the column's ValueSourceChanged event unless the variable's primary target has no parameter
' path, in which case the value source stays Unknown. Disposal runs the base cleanup first, then
' drops both presenter references.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    Partial Public Class ItemGridVariableProxy : Inherits ItemVariableProxy

        Friend Sub New(row As ItemItemPresenter, column As VariableColumnPresenter, initialValue As String)
            MyBase.New(row.Item, column.ColumnDefinition.Variable, initialValue)

            ' Assigning _column subscribes _column_ValueSourceChanged through its Handles clause.
            Me._row = row
            Me._column = column

            ' With no parameter path the source is fixed as Unknown. The change handler repeats
            ' this check, so it never overwrites that value.
            If String.IsNullOrEmpty(Me._column.ColumnDefinition.Variable.PrimaryTarget.ParameterPath) Then
                Me.ValueSource = VariableValueSource.Unknown
            Else
                Me.ValueSource = Me._column.ValueSource
            End If

        End Sub

        Public Overrides ReadOnly Property ProxySource As IVariableSource
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property RowPresenter As ItemItemPresenter
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property ItemGrid As ItemGridPresenter
            Get
                Return Me._itemGrid
            End Get
        End Property

        Public ReadOnly Property Column As VariableColumnPresenter
            Get
                Return Me._column
            End Get
        End Property

        Private Sub _column_ValueSourceChanged(sender As Object, e As EventArgs) Handles _column.ValueSourceChanged

            If String.IsNullOrEmpty(Me._column.ColumnDefinition.Variable.PrimaryTarget.ParameterPath) Then Return

            Me.ValueSource = Me._column.ValueSource

        End Sub

        Public Overrides Function ToString() As String

            Return Me.Value

        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)

            MyBase.Dispose(disposing)

            Me._row = Nothing
            ' Clearing the WithEvents field also detaches the ValueSourceChanged handler.
            Me._column = Nothing

        End Sub

        Protected Overrides Sub HandleCacheItemFeed(feed As Library.FeedBase)

            MyBase.HandleCacheItemFeed(feed)

        End Sub

    End Class

End Namespace
