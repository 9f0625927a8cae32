' Represents one grid cell's variable, binding a row's item to a column's variable, and reports
' the row presenter as its proxy source. The value source follows the column only while the
' variable's primary target has a parameter path; otherwise it stays Fixed, both at construction
' and when the column's value source changes.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
Public Class ItemGridVariableProxy
    Inherits ItemVariableProxy

    Friend Sub New(row As ItemItemPresenter, column As VariableColumnPresenter, initialValue As String)
        MyBase.New(row.Item, column.ColumnDefinition.Variable, initialValue)
        _row = row
        _column = column

        If String.IsNullOrEmpty(_column.ColumnDefinition.Variable.PrimaryTarget.ParameterPath) Then
            Me.ValueSource = VariableValueSource.Fixed
        Else
            Me.ValueSource = _column.ValueSource
        End If
    End Sub

    Public Overrides ReadOnly Property ProxySource As IVariableSource
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property RowPresenter As ItemItemPresenter
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property ItemGrid As ItemGridPresenter
        Get
            Return _itemGrid
        End Get
    End Property

    Private WithEvents _column As VariableColumnPresenter
    Public ReadOnly Property Column As VariableColumnPresenter
        Get
            Return _column
        End Get
    End Property

    ''' <summary>
    ''' Without a parameter path, the Fixed source set in the constructor is kept.
    ''' </summary>
    Private Sub _column_ValueSourceChanged(sender As Object, e As EventArgs) Handles _column.ValueSourceChanged
        If Not String.IsNullOrEmpty(_column.ColumnDefinition.Variable.PrimaryTarget.ParameterPath) Then
            Me.ValueSource = _column.ValueSource
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return Value
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Setting the WithEvents field to Nothing also unhooks the ValueSourceChanged handler from
        ' the column.
        _row = Nothing
        _column = Nothing
    End Sub

    Protected Overrides Sub HandleCacheItemFeed(feed As Library.FeedBase)
        MyBase.HandleCacheItemFeed(feed)
    End Sub

    Private _row As ItemItemPresenter
    Private _itemGrid As ItemGridPresenter
End Class
End Namespace
