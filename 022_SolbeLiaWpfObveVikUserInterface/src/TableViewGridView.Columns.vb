Imports SolbeLia.ObveVik

Partial Public Class TableViewGridView

    ''' <summary>
    ''' Makes the grid's columns again from the columns of the grid presenter (the view's data
    ''' context): one column for each, headed by its presenter.
    ''' </summary>
    Public Sub UpdateColumns()
        TableViewDataGrid.Columns.Clear()
        Dim gridPresenter = TryCast(DataContext, TableViewGridPresenter)
        If gridPresenter Is Nothing Then Return
        For Each columnPresenter In gridPresenter.Columns
            TableViewDataGrid.Columns.Add(New MyTemplateColumn With {.Header = columnPresenter})
        Next
    End Sub

End Class

Partial Public Class TableViewGridView2

    ''' <summary>
    ''' Makes the tree grid's columns again from the columns of the grid presenter (the view's data
    ''' context): the file name first, then a column for each variable and each print output.
    ''' </summary>
    Public Sub UpdateColumns()
        SfTreeGrid.Columns.Clear()
        Dim gridPresenter = TryCast(DataContext, TableViewGridPresenter)
        If gridPresenter Is Nothing Then Return
        SfTreeGrid.Columns.Add(New FileNameColumn2())
        Dim index As Integer = 0
        For Each columnPresenter In gridPresenter.Columns
            Dim variableColumnPresenter = TryCast(columnPresenter, VariableColumnPresenter)
            If variableColumnPresenter IsNot Nothing Then
                SfTreeGrid.Columns.Add(New VariableColumn2(variableColumnPresenter, index))
            ElseIf TypeOf columnPresenter Is PrintModeOutputColumnPresenter Then
                SfTreeGrid.Columns.Add(New PrintModeOutputColumn2(columnPresenter))
            End If
            index += 1
        Next
    End Sub

End Class
