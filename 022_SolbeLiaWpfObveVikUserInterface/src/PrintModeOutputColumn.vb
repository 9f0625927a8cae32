' Renders a print-mode output cell whose contents depend on which column it is in. Each
' PrintModeOutputColumn2 passes its TableViewColumnPresenter to its own selector, and that
' selector binds an ItemsControl to the row's Outputs, indexed by the column's Id. Each
' DataTemplate carries a resource dictionary loaded from a XAML file in the user-interface
' assembly. PrintModeOutputTypePresenterTemplateSelector2 then looks up per-output templates by
' key, calling FindResource on the element being templated. Outputs are therefore drawn by XAML
' templates chosen by output type, while the surrounding Grid and ItemsControl are built in code.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports Syncfusion.UI.Xaml.TreeGrid
Imports SolbeLia.ObveVik
Imports SolbeLia.Wpf.ObveVik
Imports SolbeLia.Wpf.Icons

<CLSCompliant(False)>
Public Class PrintModeOutputColumn2 : Inherits TreeGridTextColumn
    Private _columnPresenter As TableViewColumnPresenter

    Public Sub New(columnPresenter As TableViewColumnPresenter)
        _columnPresenter = columnPresenter
        ' Each column gets a separate selector because the binding path built in CreateEditor
        ' embeds this column's Id.
        CellTemplateSelector = New PrintModeOutputColumnTemplateSelector2(_columnPresenter)
    End Sub

    Private Class PrintModeOutputColumnTemplateSelector2
        Inherits TemplateSelector

        Private _columnPresenter As TableViewColumnPresenter

        Public Sub New(columnPresenter As TableViewColumnPresenter)
            MyBase.New()
            _columnPresenter = columnPresenter
        End Sub

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

            ' Create a DataTemplate for the item presenter
            Dim itemPresenter = TryCast(item, TableViewItemPresenter)
            If itemPresenter Is Nothing Then Return Nothing
            ' Attaching the dictionary to the template's Resources puts it on the resource lookup
            ' path of elements created from this template, which is where the item selector's
            ' FindResource calls search. A new dictionary is loaded for every template created.
            Dim dataTemplate = New DataTemplate() With {.Resources = New ResourceDictionary() With {.Source = New Uri("/SolbeLia.Wpf.ObveVik.UserInterface;component/Themes/PrintModeOutputTypePresenterStyle2.xaml", UriKind.RelativeOrAbsolute)}}


            'Root layout
            Dim gridFactory = New FrameworkElementFactory(GetType(Grid))
            gridFactory.SetValue(Grid.MarginProperty, New Thickness(3, 0, 3, 0))
            gridFactory.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)

            ' Create 2 columns in the grid (icon, filename)
            gridFactory.AddHandler(FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf OnGridLoaded))

            gridFactory.AppendChild(CreateEditor())



            'assign the root panel of the datatemplate to the visual tree 
            dataTemplate.VisualTree = gridFactory
            Return dataTemplate

        End Function

        ''' <summary>
        ''' Loaded can fire more than once, so the Auto and star columns are added only to a Grid
        ''' that has none yet.
        ''' </summary>
        Private Shared Sub OnGridLoaded(sender As Object, e As RoutedEventArgs)
            Dim grid = TryCast(sender, Grid)
            If grid Is Nothing OrElse grid.ColumnDefinitions.Count > 0 Then Return
            grid.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(1, GridUnitType.Auto)})
            grid.ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(1, GridUnitType.Star)})
        End Sub

        Protected Overridable Function CreateEditor() As FrameworkElementFactory
            'Row Selector
            Dim itemsControlFactory = New FrameworkElementFactory(GetType(ItemsControl))
            itemsControlFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
            ' Each entry of the bound list is templated according to its output type. The binding
            ' path is fixed when the template is built: a column Id of 3, for example, yields the
            ' path Outputs[3], an indexer lookup on the row's Outputs.
            itemsControlFactory.SetValue(ItemsControl.ItemTemplateSelectorProperty, New PrintModeOutputTypePresenterTemplateSelector2)

            'Bind ItemsSources of Filename to Presenter!
            itemsControlFactory.SetBinding(ItemsControl.ItemsSourceProperty, New Binding($"Outputs[{_columnPresenter.Id}]"))
            itemsControlFactory.SetValue(Grid.ColumnProperty, 1)

            Return itemsControlFactory

        End Function
    End Class
End Class

''' <summary>
''' Picks a XAML template for each print-mode output by its runtime type; the shared GetTemplateFor
''' builds a code-only alternative for file outputs.
''' </summary>
Public Class PrintModeOutputTypePresenterTemplateSelector2 : Inherits DataTemplateSelector

    Private Shared Function GetIcon() As FrameworkElementFactory
        Return New FrameworkElementFactory(GetType(Wpf.Icons.PartLight))
    End Function

    ''' <summary>
    ''' Builds a horizontal row of a part icon and the file's FileName, bound OneWay. Returns
    ''' Nothing for any output that isn't a PrintModeOutputFilePresenter.
    ''' </summary>
    Public Shared Function GetTemplateFor([file] As PrintModeOutputTypePresenter) As DataTemplate
        Dim filePresenter = TryCast([file], PrintModeOutputFilePresenter)
        If filePresenter Is Nothing Then Return Nothing

        Dim template = New DataTemplate()

        'create root factory
        Dim rootFactory As New FrameworkElementFactory(GetType(StackPanel))
        rootFactory.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)

        Dim factory As FrameworkElementFactory = Nothing

        rootFactory.AppendChild(GetIcon)
        factory = New FrameworkElementFactory(GetType(TextBlock))
        factory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("FileName") With {.Mode = System.Windows.Data.BindingMode.OneWay})
        rootFactory.AppendChild(factory)
        template.VisualTree = rootFactory

        Return template
    End Function

    ''' <summary>
    ''' Returns a template based on the data type 
    ''' </summary>
    ''' <param name="item">the item being displayed</param>
    ''' <param name="container">the ui element displaying it</param>
    ''' <returns>a datatemplate specific for that item</returns>
    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

        If item Is Nothing Then Return Nothing
        Dim frameworkElement = TryCast(container, FrameworkElement)


        ' Types are tested in this order and the first match wins. FindResource raises an
        ' exception if a key isn't found on the container's resource path, while an entry of the
        ' wrong type becomes Nothing through TryCast.
        If TypeOf item Is PrintModeOutputFilePresenter Then
            'return item icon and text.
            Return TryCast(frameworkElement.FindResource("PrintModeFileOutputPresenterTemplate"), DataTemplate)

        ElseIf TypeOf item Is PrintModeNotOutputPresenter Then
            Return TryCast(frameworkElement.FindResource("PrintModeNotOutputPresenterTemplate"), DataTemplate)


        ElseIf TypeOf item Is PrintModePrinterOutputPresenter Then
            Return TryCast(frameworkElement.FindResource("PrintModePrinterOutputPresenterTemplate"), DataTemplate)

        Else
            'for any other type, just return Nothing. Don't know what to do with it.
            Return Nothing

        End If

    End Function
End Class
