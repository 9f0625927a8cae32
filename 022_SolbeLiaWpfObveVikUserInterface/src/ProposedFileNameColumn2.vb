' Shows a row's proposed file name as a horizontal run of pieces, so that placeholder parts of the
' name can be drawn differently from literal text. The column's selector wraps an ItemsControl
' bound to the row's ProposedFileNameItems inside a Grid. ProposedFileNameItemTemplateSelector2
' then picks a template for each piece. Placeholder pieces appear as light grey rounded chips with
' dimmed text, and every other FileNameItem is plain text. Only ItemItemPresenter rows and
' FileNameItem pieces get templates.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports Syncfusion.UI.Xaml.TreeGrid
Imports SolbeLia.ObveVik

<CLSCompliant(False)>
Public Class ProposedFileNameColumn2 : Inherits TreeGridTextColumn


    Private _columnPresenter As TableViewColumnPresenter

    Public Sub New()
        CellTemplateSelector = New ProposedFileNameColumnTemplateSelector2
    End Sub

    Public Class ProposedFileNameColumnTemplateSelector2
        Inherits TemplateSelector

        Public Sub New()
        End Sub
        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim presenter = TryCast(item, ItemItemPresenter)
            ' Rows that aren't ItemItemPresenter objects get no template from this selector.
            If presenter Is Nothing Then Return Nothing

            Dim template = New DataTemplate()

            'Root layout
            Dim gridFactory As FrameworkElementFactory
            gridFactory = New FrameworkElementFactory(GetType(Grid))
            gridFactory.SetValue(Grid.MarginProperty, New Thickness(3, 0, 3, 0))
            gridFactory.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)

            ' Create 2 columns in the grid (icon, filename)
            gridFactory.AddHandler(FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf AddGridColumns))

            gridFactory.AppendChild(CreateEditor())

            template.VisualTree = gridFactory
            Return template
        End Function

        ''' <summary>
        ''' Loaded may fire more than once per Grid, so the Auto and star columns are added only
        ''' when none exist.
        ''' </summary>
        Private Shared Sub AddGridColumns(sender As Object, e As RoutedEventArgs)
            Dim root = TryCast(sender, Grid)
            If root Is Nothing OrElse root.ColumnDefinitions.Count > 0 Then Return
            root.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)})
            root.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        End Sub

        Protected Overridable Function CreateEditor() As FrameworkElementFactory
            Dim itemsControlFactory = New FrameworkElementFactory(GetType(ItemsControl))
            Dim stackPanel = New FrameworkElementFactory(GetType(StackPanel))
            stackPanel.SetValue(System.Windows.Controls.StackPanel.OrientationProperty, Orientation.Horizontal)

            ' Replacing the ItemsControl's default vertical panel with a horizontal StackPanel
            ' lays the pieces side by side, so they read as one file name instead of stacking into
            ' lines.
            Dim itemsPanel As New ItemsPanelTemplate
            itemsPanel.VisualTree = stackPanel

            itemsControlFactory.SetValue(ItemsControl.ItemsPanelProperty, itemsPanel)
            itemsControlFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)

            itemsControlFactory.SetValue(ItemsControl.ItemTemplateSelectorProperty, New ProposedFileNameItemTemplateSelector2)

            'Bind ItemsSources of Filename to Presenter!
            itemsControlFactory.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("ProposedFileNameItems"))

            ' Column 1 is the star column added on Loaded, so the name fills the remaining cell
            ' width.
            itemsControlFactory.SetValue(Grid.ColumnProperty, 1)

            Return itemsControlFactory

        End Function

    End Class

    Public Class ProposedFileNameItemTemplateSelector2
        Inherits DataTemplateSelector

        Public Sub New()

        End Sub

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim neutralTemplate = New DataTemplate()

            Dim fileNameItem = TryCast(item, FileNameItem)
            ' Pieces that aren't FileNameItem objects get no template.
            If fileNameItem Is Nothing Then Return Nothing
            Dim dimmedFactor As Double = 0.7

            Dim factory As FrameworkElementFactory = Nothing
            ' ParentPlaceholderItem and PlaceholderItem share one look. Because the test uses
            ' TypeOf, subclasses of either type also get the chip.
            If TypeOf fileNameItem Is ParentPlaceholderItem OrElse TypeOf fileNameItem Is PlaceholderItem Then
                'Placeholder items
                Dim placeHolderBorderFactory = New FrameworkElementFactory(GetType(System.Windows.Controls.Border))
                placeHolderBorderFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
                placeHolderBorderFactory.SetValue(Border.CornerRadiusProperty, New CornerRadius(3))
                placeHolderBorderFactory.SetValue(Border.BackgroundProperty, New SolidColorBrush(ColorConverter.ConvertFromString("#F1F1F1")))
                placeHolderBorderFactory.SetValue(Border.BorderThicknessProperty, New Thickness(1))
                placeHolderBorderFactory.SetValue(Border.BorderBrushProperty, New SolidColorBrush(ColorConverter.ConvertFromString("#C2C2C2")))
                placeHolderBorderFactory.SetValue(Border.PaddingProperty, New Thickness(4, 0, 4, 0))

                factory = New FrameworkElementFactory(GetType(System.Windows.Controls.TextBlock))
                factory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("Text"))
                factory.SetValue(TextBlock.FontWeightProperty, FontWeights.Normal)
                factory.SetValue(TextBlock.ForegroundProperty, New SolidColorBrush(ColorConverter.ConvertFromString("#101010")))
                factory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
                ' Only the text is dimmed, to 70 percent opacity; the chip's background and border
                ' stay fully opaque.
                factory.SetValue(UIElement.OpacityProperty, dimmedFactor)
                placeHolderBorderFactory.AppendChild(factory)
                neutralTemplate.VisualTree = placeHolderBorderFactory
            Else
                'Regular items
                factory = New FrameworkElementFactory(GetType(TextBlock))
                ' Regular pieces get no border, padding or margin, so neighbouring literal pieces
                ' sit flush and read as continuous text.
                factory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("Text"))
                factory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)

                neutralTemplate.VisualTree = factory

            End If

            Return neutralTemplate

        End Function
    End Class

End Class
