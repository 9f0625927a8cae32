' Rebuilds the grid's columns each time its items source changes: one row per parameter definition
' and one column per document configuration. Columns are a read-only Name column, a header-less
' template column, then a TemplateColumn per configuration whose Header holds the configuration
' object. TemplateColumn reads that Header to choose each cell's value.
#Region " Imports "

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
' Imports Microsoft.Windows.Controls
Imports SolbeLia.Cad

#End Region

Public Class ConfigurationAwareDataGrid
    Inherits DataGrid

    Protected Overrides Sub OnItemsSourceChanged(ByVal oldValue As System.Collections.IEnumerable, ByVal newValue As System.Collections.IEnumerable)
        MyBase.OnItemsSourceChanged(oldValue, newValue)
        ' The base call runs first so ItemsSource already holds newValue when UpdateColumns reads
        ' it.
        Me.UpdateColumns()
    End Sub

    Private Sub UpdateColumns()
        Diagnostics.Trace.WriteLine("Foo")
        Dim parameters As ParameterDefinitionCollection = TryCast(Me.ItemsSource, ParameterDefinitionCollection)
        ' Columns are cleared even when the new source is not a ParameterDefinitionCollection, so
        ' Nothing or any other source leaves the grid with no columns.
        Me.Columns.Clear()
        If parameters IsNot Nothing Then

            Dim doc As Document = parameters.ParentFeature.Document
            Dim leadingColumn As New DataGridTextColumn
            leadingColumn.Header = "Name"
            leadingColumn.Binding = New Binding("Name")
            leadingColumn.IsReadOnly = True
            Me.Columns.Add(leadingColumn)
            ' FindResource throws when a key cannot be found from this grid, and DirectCast throws
            ' when the resource is not a DataTemplate.
            Dim cellTemplate As DataTemplate = DirectCast(Me.FindResource("CellTemplate"), DataTemplate)
            Dim cellEditTemplate As DataTemplate = DirectCast(Me.FindResource("CellEditingTemplate"), DataTemplate)
            Dim headerTemplate As DataTemplate = DirectCast(Me.FindResource("HeaderTemplate"), DataTemplate)
            Dim col As New TemplateColumn
            ' TemplateColumn reads Header with TryCast to Configuration, so this column asks the
            ' document for values with a Nothing configuration.
            col.Header = Nothing
            col.CellTemplate = cellTemplate
            col.CellEditingTemplate = cellEditTemplate
            col.HeaderTemplate = headerTemplate
            Me.Columns.Add(col)

            ' With two configurations the grid ends with four columns: Name, the header-less
            ' column, then one per configuration in collection order.
            For Each conf In parameters.ParentFeature.Document.Configurations
                col = New TemplateColumn
                col.Header = conf
                col.CellTemplate = cellTemplate
                col.CellEditingTemplate = cellEditTemplate
                col.HeaderTemplate = headerTemplate
                Me.Columns.Add(col)
            Next

        End If
    End Sub


End Class
