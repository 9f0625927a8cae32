' Displays a row's ProposedDirectoryName as a single line of text at font size 12 in a tree-grid
' text column. The column installs its selector in the constructor, and the selector builds a
' fresh TextBlock template for each ItemItemPresenter row.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports Syncfusion.UI.Xaml.TreeGrid
Imports SolbeLia.ObveVik

<CLSCompliant(False)>
Public Class ProposedDirectoryNameColumn2 : Inherits TreeGridTextColumn
    Private _columnPresenter As TableViewColumnPresenter

    Public Sub New()
        CellTemplateSelector = New ProposedDirectoryNameColumnTemplateSelector2
    End Sub

    Public Class ProposedDirectoryNameColumnTemplateSelector2
        Inherits TemplateSelector

        Public Sub New()
        End Sub

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim defaultDataTemplate As New DataTemplate()
            Dim itemPresenterTypeFontSize As Double = 12

            ' Create a DataTemplate for the item presenter
            Dim itemPresenter = TryCast(item, ItemItemPresenter)
            ' Rows that aren't ItemItemPresenter objects get no template, so the binding below
            ' only ever runs against presenters of that kind.
            If itemPresenter Is Nothing Then Return Nothing

            ' Create a DataTemplate for the item presenter type
            Dim itemPresenterTypeFactory As FrameworkElementFactory = Nothing
            itemPresenterTypeFactory = New FrameworkElementFactory(GetType(TextBlock))
            itemPresenterTypeFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
            itemPresenterTypeFactory.SetValue(TextBlock.FontSizeProperty, itemPresenterTypeFontSize)
            ' TextBlock.Text binds one-way by default, so the cell reflects the presenter's value
            ' but never writes back to it.
            itemPresenterTypeFactory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("ProposedDirectoryName"))
            itemPresenterTypeFactory.SetValue(FrameworkElement.MarginProperty, New Thickness(3, 0, 3, 0))

            defaultDataTemplate.VisualTree = itemPresenterTypeFactory
            Return defaultDataTemplate

        End Function

    End Class

End Class
