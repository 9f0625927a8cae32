' Shows a file-name cell in a tree grid: an icon chosen from the row's IconResourceKey, followed
' by the row's FileName. One shared selector instance builds a new DataTemplate per row item,
' because the icon type and its opacity depend on that item and can't come from one static
' template. The root Grid gets its Auto icon column and star text column when it loads.
Imports SolbeLia.ObveVik
Imports System.Windows
Imports System.Runtime.InteropServices
Imports System.Windows.Controls
Imports Syncfusion.UI.Xaml.TreeGrid
Imports SolbeLia.Wpf.Icons

<CLSCompliant(False)>
Public Class FileNameColumn2 : Inherits TreeGridTemplateColumn

    Private NotInheritable Class FileNameColumnTemplateSelector
        Inherits TemplateSelector

        ''' <summary>
        ''' Single shared instance behind a private constructor. The selector keeps no per-column
        ''' state, so every FileNameColumn2 uses this same object.
        ''' </summary>
        Friend Shared ReadOnly Instance As New FileNameColumnTemplateSelector

        Private Sub New()
        End Sub

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
            Dim tableViewItemPresenter = TryCast(item, TableViewItemPresenter)
            If tableViewItemPresenter Is Nothing Then Return Nothing

            'Root layout
            Dim gridFactory = New FrameworkElementFactory(GetType(Grid))
            gridFactory.SetValue(Grid.MarginProperty, New Thickness(3, 0, 3, 0))
            ' Create 2 columns in the grid (icon, filename)
            gridFactory.AddHandler(FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf AddColumnDefinitions))

            Dim iconFactory As FrameworkElementFactory
            ' The key match is exact and case-sensitive, and "Drawing" and "DrawingSheet" share
            ' the same icon. Any other key, including Nothing, falls through to BoxLight.
            Select Case tableViewItemPresenter.IconResourceKey
                Case "Part"
                    iconFactory = New FrameworkElementFactory(GetType(PartLight))
                Case "Assembly"
                    iconFactory = New FrameworkElementFactory(GetType(AssemblyLight))
                Case "Drawing"
                    iconFactory = New FrameworkElementFactory(GetType(DrawingLight))
                Case "CutListItem"
                    iconFactory = New FrameworkElementFactory(GetType(CutListItemIcon16x16))
                Case "DrawingSheet"
                    iconFactory = New FrameworkElementFactory(GetType(DrawingLight))
                Case Else
                    iconFactory = New FrameworkElementFactory(GetType(BoxLight))
            End Select
            'if the item is a virtual component, make the icon transparent
            Dim copyModeItem = TryCast(tableViewItemPresenter, CopyModeItemItemPresenter)
            ' Only copy-mode rows carry IsVirtualComponent; every other presenter type keeps full
            ' opacity.
            If copyModeItem IsNot Nothing Then
                If copyModeItem.IsVirtualComponent Then
                    iconFactory.SetValue(UIElement.OpacityProperty, 0.5)
                End If
            End If
            ' The fixed 20x20 size in the Auto column makes column 0 exactly 23 wide: 20 for the
            ' icon plus the 3-unit right margin that separates it from the text.
            iconFactory.SetValue(Grid.ColumnProperty, 0)
            iconFactory.SetValue(FrameworkElement.WidthProperty, 20.0)
            iconFactory.SetValue(FrameworkElement.HeightProperty, 20.0)
            iconFactory.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 0, 3, 0))

            gridFactory.AppendChild(iconFactory)

            ' TextBlock for the FileName
            Dim textFactory = New FrameworkElementFactory(GetType(TextBlock))
            textFactory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
            textFactory.SetBinding(TextBlock.TextProperty, New System.Windows.Data.Binding("FileName") With {.Mode = System.Windows.Data.BindingMode.OneWay})

            textFactory.SetValue(Grid.ColumnProperty, 1) ' Second column for the filename
            gridFactory.AppendChild(textFactory)

            Return New DataTemplate With {.VisualTree = gridFactory}
        End Function

        ''' <summary>
        ''' Loaded may fire more than once per Grid, so columns are added only when none exist yet.
        ''' </summary>
        Private Shared Sub AddColumnDefinitions(sender As Object, e As RoutedEventArgs)
            Dim rootGrid = TryCast(sender, Grid)
            If rootGrid Is Nothing OrElse rootGrid.ColumnDefinitions.Count > 0 Then Return
            rootGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)})
            rootGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
        End Sub
    End Class

    ''' <summary>
    ''' Every column instance points at the shared selector instead of building its own.
    ''' </summary>
    Sub New()
        CellTemplateSelector = FileNameColumnTemplateSelector.Instance
    End Sub
End Class
