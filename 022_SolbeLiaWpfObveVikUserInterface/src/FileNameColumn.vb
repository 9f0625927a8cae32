' Defines a Syncfusion tree grid column whose cells show an item icon next to its file name. The
' constructor attaches one shared, private template selector. For each TableViewItemPresenter row
' it builds a new template: a Grid with the icon in column 0 and a one-way FileName binding in
' column 1. The grid's two columns are added by a Loaded handler once the grid exists.
Imports Syncfusion.UI.Xaml.TreeGrid
Imports System.Windows.Controls
Imports System.Windows
Imports SolbeLia.ObveVik
Imports SolbeLia.Wpf.Icons

<CLSCompliant(False)>
Public Class FileNameColumn
    Inherits Syncfusion.UI.Xaml.TreeGrid.TreeGridTemplateColumn


    Public Sub New()
        MyBase.New()
        MyBase.CellTemplateSelector = FileNameColumnTemplateSelector.Instance
    End Sub


    ''' <summary>
    ''' Its private constructor means the shared Instance field is the only selector object, and
    ''' every column created uses it.
    ''' </summary>
    Private Class FileNameColumnTemplateSelector
        Inherits TemplateSelector

        Friend Shared ReadOnly Instance As New FileNameColumnTemplateSelector

        Private Sub New()
            MyBase.New()

        End Sub


        Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate


            Dim treeItem = TryCast(item, TableViewItemPresenter)
            ' Rows that are not TableViewItemPresenter get no template, so the cell stays empty.
            If treeItem Is Nothing Then
                Return Nothing
            End If

            Dim stackPanelFactory As New FrameworkElementFactory(GetType(Grid))
            stackPanelFactory.SetValue(Grid.MarginProperty, New Thickness(3, 0, 3, 0))
            stackPanelFactory.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)

            ' The handler is attached through the factory, so each grid built from the template
            ' gets it and adds its column definitions when it loads.
            stackPanelFactory.AddHandler(FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf AddColumnDefinitions))

            Dim iconFactory As FrameworkElementFactory

            ' An unrecognised key falls to ItemIcon, so iconFactory is always set before the
            ' SetValue calls below, and "DrawingSheet" reuses the drawing icon.
            Select Case treeItem.IconResourceKey
                Case "Part"
                    iconFactory = New FrameworkElementFactory(GetType(PartIcon))
                Case "Assembly"
                    iconFactory = New FrameworkElementFactory(GetType(AssemblyIcon))
                Case "Drawing"
                    iconFactory = New FrameworkElementFactory(GetType(DrawingIcon))
                Case "CutListItem"
                    iconFactory = New FrameworkElementFactory(GetType(CutListItemIcon16x16))
                Case "DrawingSheet"
                    iconFactory = New FrameworkElementFactory(GetType(DrawingIcon))
                Case Else
                    iconFactory = New FrameworkElementFactory(GetType(ItemIcon))
            End Select

            Dim componentItem = TryCast(item, CopyModeItemItemPresenter)

            ' Virtual components show the same icon at half opacity, which marks them apart from
            ' real files.
            If componentItem IsNot Nothing AndAlso componentItem.IsVirtualComponent = True Then
                iconFactory.SetValue(UIElement.OpacityProperty, 0.5)
            End If

            iconFactory.SetValue(Grid.ColumnProperty, 0)
            iconFactory.SetValue(FrameworkElement.WidthProperty, 16.0)
            iconFactory.SetValue(FrameworkElement.HeightProperty, 16.0)
            iconFactory.SetValue(Grid.MarginProperty, New Thickness(0, 0, 5, 0))
            stackPanelFactory.AppendChild(iconFactory)

            Dim textFactory As New FrameworkElementFactory(GetType(TextBlock))
            textFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
            ' OneWay means the cell only shows FileName and never writes text back to the
            ' presenter.
            textFactory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("FileName") With {.Mode = System.Windows.Data.BindingMode.OneWay})
            textFactory.SetValue(Grid.ColumnProperty, 1)

            stackPanelFactory.AppendChild(textFactory)

            Dim dataTemplate As New DataTemplate
            dataTemplate.VisualTree = stackPanelFactory

            Return dataTemplate

        End Function

        ''' <summary>
        ''' Gives the loaded grid an Auto column for the icon and a Star column so the name fills
        ''' the rest of the width.
        ''' </summary>
        Private Shared Sub AddColumnDefinitions(sender As Object, e As RoutedEventArgs)
            Dim rootGrid = TryCast(sender, Grid)
            ' The count check stops a repeated Loaded event, for example after the element is
            ' reloaded, from adding a second pair of columns.
            If rootGrid Is Nothing OrElse rootGrid.ColumnDefinitions.Count > 0 Then Return
            rootGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)})
            rootGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        End Sub

    End Class

End Class
