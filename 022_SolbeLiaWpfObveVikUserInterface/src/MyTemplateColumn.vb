' A DataGrid template column that lets the base class build each cell's display or editing element
' from its template. It then sets that element's content to the row presenter's VariableProxy,
' looked up by the column header's Id. Rows whose item is not an ItemItemPresenter keep the
' template's own content.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Api

Public Class MyTemplateColumn
    Inherits DataGridTemplateColumn

    Protected Overrides Function GenerateElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Return Me.InjectDataContext(MyBase.GenerateElement(cell, dataItem), cell, dataItem)
    End Function

    ''' <summary>
    ''' This only defers to the base class, so the injected Content is set when elements are
    ''' generated, not when cells refresh.
    ''' </summary>
    Protected Overrides Sub RefreshCellContent(element As FrameworkElement, propertyName As String)
        MyBase.RefreshCellContent(element, propertyName)
    End Sub

    ''' <summary>
    ''' The element is cast to ContentPresenter. The lookup key is header.Id, so each column shows
    ''' the variable that matches its own Id.
    ''' </summary>
    Private Function InjectDataContext(element As FrameworkElement, cell As DataGridCell, dataItem As Object) As FrameworkElement
        If element IsNot Nothing Then
			' A Nothing header skips injection. A non-null header of another type makes this cast
			' throw.
			Dim header As TableViewColumnPresenter = CType(cell.Column.Header, TableViewColumnPresenter)
			If header IsNot Nothing Then
                Dim presenter As ItemItemPresenter = TryCast(dataItem, ItemItemPresenter)
                If presenter IsNot Nothing Then
                    Dim variable As VariableProxy = presenter.Variable(header.Id)
                    Dim contentPresenter As ContentPresenter = CType(element, ContentPresenter)
                    contentPresenter.Content = variable
                End If
            End If
        End If
        Return element
    End Function

    ''' <summary>
    ''' Editing elements get the same injection, so edit templates show the same VariableProxy as
    ''' the display template.
    ''' </summary>
    Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Return Me.InjectDataContext(MyBase.GenerateEditingElement(cell, dataItem), cell, dataItem)
    End Function

End Class
