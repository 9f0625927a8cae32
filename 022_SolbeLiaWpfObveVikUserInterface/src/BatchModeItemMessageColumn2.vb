' Supplies a tree-grid text column whose cells are built in code rather than XAML. The column's
' constructor installs its own template selector, and that selector builds a fresh DataTemplate
' for each row item that is a TableViewItemPresenter. Each template is a Grid whose only child is
' an ItemsControl bound to the row's MainMessages, with a tooltip ItemsControl bound to Messages.
' Both controls render their entries through BatchModeItemMessageTemplateSelector2. The Grid's
' column definitions are added when each Grid loads, not in the factory.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Syncfusion.UI.Xaml.TreeGrid
Imports SolbeLia.ObveVik


<CLSCompliant(False)>
Public Class BatchModeItemMessageColumn2 : Inherits TreeGridTextColumn

    Private _columnPresenter As TableViewColumnPresenter

    Public Sub New(columnPresenter As TableViewColumnPresenter)
        _columnPresenter = columnPresenter
        CellTemplateSelector = New BatchModeItemMessageColumnTemplateSelector2(_columnPresenter)
    End Sub


    Private Class BatchModeItemMessageColumnTemplateSelector2
        Inherits TemplateSelector

        Private _columnPresenter As TableViewColumnPresenter

        Public Sub New(ByVal columnPresenter As TableViewColumnPresenter)
            MyBase.New()
            _columnPresenter = columnPresenter
        End Sub

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            ' Create a DataTemplate for the item presenter
            Dim itemPresenter = TryCast(item, TableViewItemPresenter)
            ' Rows whose data object isn't a TableViewItemPresenter get no template from this
            ' selector, so nothing below works on a null presenter.
            If itemPresenter Is Nothing Then Return Nothing

            Dim datatemplate As New DataTemplate()
            If itemPresenter Is Nothing Then
                Return datatemplate
            End If

            'Root layout
            Dim gridFactory = New FrameworkElementFactory(GetType(Grid))
            gridFactory.SetValue(Grid.MarginProperty, New Thickness(3, 0, 3, 0))
            gridFactory.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)

            ' Create 2 columns in the grid (TypeIcon, Filename)
            gridFactory.AddHandler(FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf AddColumnDefinitions))

            ' The editor sits in grid column 1, the star-sized column added on Loaded, so it takes
            ' all remaining width. Column 0 is Auto and holds nothing here, so it shrinks to zero
            ' width.
            gridFactory.AppendChild(CreateEditor())

            'Tooltip
            Dim tooltip As ItemsControl = CreateTooltip(itemPresenter)
            ' The tooltip is a concrete ItemsControl built once per SelectTemplate call and set as
            ' a plain value, unlike the editor, which is a factory turned into a new element for
            ' each cell.
            gridFactory.SetValue(FrameworkElement.ToolTipProperty, tooltip)

            'assign the root panel of the datatemplate to the visual tree 
            datatemplate.VisualTree = gridFactory

            Return datatemplate

        End Function

        ''' <summary>
        ''' Runs on each Grid's Loaded event. Because Loaded can fire again when an element is
        ''' re-attached to the tree, the Count check stops a second pair of columns being added. The
        ''' result is an Auto column 0 followed by a star column 1.
        ''' </summary>
        Private Shared Sub AddColumnDefinitions(sender As Object, e As RoutedEventArgs)
            Dim rootGrid = TryCast(sender, Grid)
            If rootGrid Is Nothing OrElse rootGrid.ColumnDefinitions.Count > 0 Then Return
            rootGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)})
            rootGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        End Sub

        ''' <summary>
        ''' Overridable so a derived selector can swap the cell content; whatever it returns must
        ''' set Grid.Column to 1 to land in the star column.
        ''' </summary>
        Protected Overridable Function CreateEditor() As FrameworkElementFactory
            Dim itemsControlFactory = New FrameworkElementFactory(GetType(ItemsControl))

            itemsControlFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)

            itemsControlFactory.SetValue(ItemsControl.ItemTemplateSelectorProperty, New BatchModeItemMessageTemplateSelector2)

            'Bind ItemsSources of Filename to Presenter!
            itemsControlFactory.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("MainMessages"))

            itemsControlFactory.SetValue(Grid.ColumnProperty, 1)


            Return itemsControlFactory


        End Function

        Private Function CreateTooltip(item As TableViewItemPresenter) As ItemsControl


            Dim itemsControlFactory As New ItemsControl()

            itemsControlFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)

            itemsControlFactory.SetValue(ItemsControl.ItemTemplateSelectorProperty, New BatchModeItemMessageTemplateSelector2)

            'Bind ItemsSources of Filename to Presenter!
            itemsControlFactory.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("Messages"))

            itemsControlFactory.SetValue(Grid.ColumnProperty, 1)


            Return itemsControlFactory
        End Function
    End Class
End Class
