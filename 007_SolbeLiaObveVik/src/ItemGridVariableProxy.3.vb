' Binds one grid cell, a row presenter and a variable column, to the row item's variable through
' the base item proxy. The row serves as the proxy's variable source. The value source follows the
' column's only when the column variable's primary target has a parameter path; otherwise it stays
' Default.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
Partial Public Class ItemGridVariableProxy
    Inherits ItemVariableProxy

    Friend Sub New(row As ItemItemPresenter, column As VariableColumnPresenter)
        MyBase.New(row.Item, column.ColumnDefinition.Variable)
        _row = row
        _column = column

        If String.IsNullOrEmpty(_column.ColumnDefinition.Variable.PrimaryTarget.ParameterPath) Then
            ValueSource = VariableValueSource.Default
        Else
            ValueSource = _column.ValueSource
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

    Public ReadOnly Property Column As VariableColumnPresenter
        Get
            Return _column
        End Get
    End Property

    ''' <summary>
    ''' Without a parameter path, column changes are ignored and the Default chosen in the
    ''' constructor stays.
    ''' </summary>
    Private Sub _column_ValueSourceChanged(sender As Object, e As EventArgs) Handles _column.ValueSourceChanged
        If String.IsNullOrEmpty(_column.ColumnDefinition.Variable.PrimaryTarget.ParameterPath) Then
            Return
        End If

        ValueSource = _column.ValueSource
    End Sub

    Public Overrides Function ToString() As String
        Return Value
    End Function

#Region "IDisposable"
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Because _column is handled with Handles, setting it to Nothing also detaches
        ' _column_ValueSourceChanged, so a disposed proxy stops following the column.
        _row = Nothing
        _column = Nothing
    End Sub

    Protected Overrides Sub HandleCacheItemFeed(feed As Library.FeedBase)
        MyBase.HandleCacheItemFeed(feed)
    End Sub
#End Region
End Class
End Namespace
