' Builds WPF data templates in code for a batch-mode tree grid: message cells that show a level
' icon with text, or per-level count badges for a rollup, and variable-column cells that show a
' validation strip plus a control chosen by the variable's type. Templates are assembled as
' FrameworkElementFactory trees and instantiated later by WPF. A factory can only set dependency
' properties, bindings and handlers, so Grid column definitions are added in Loaded handlers
' instead. VariableColumn2 pairs a display selector with an editor selector derived from it. The
' editor selector swaps the cell's data context for an input presenter, drops the validation icons
' and adds a reset button. ItemGridCellContent2 ties a column to a variable proxy and runs a
' removal callback when disposed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports SolbeLia.ObveVik
Imports Syncfusion.UI.Xaml.TreeGrid
Imports SolbeLia.Wpf.Icons

''' <summary>
''' Selects a <see cref="DataTemplate"/> for a <see cref="BatchModeItemMessagePresenter"/>.
''' </summary>
Public Class BatchModeItemMessageTemplateSelector2
    Inherits DataTemplateSelector

    ''' <summary>
    ''' Maps a log level to an icon factory with a height of 16. Error and Critical share the same
    ''' icon, and any level without a case returns Nothing, so callers must check the result before
    ''' appending it.
    ''' </summary>
    Private Shared Function GetIcon(level As LogLevel) As FrameworkElementFactory
        Dim icon As FrameworkElementFactory = Nothing

        Select Case level
            Case LogLevel.Error
                icon = New FrameworkElementFactory(GetType(TableErrorDark))
            Case LogLevel.Warning
                icon = New FrameworkElementFactory(GetType(TableWarningDark))
            Case LogLevel.Critical
                icon = New FrameworkElementFactory(GetType(TableErrorDark))
            Case LogLevel.Info
                icon = New FrameworkElementFactory(GetType(TableInfoDark))
            Case LogLevel.Success
                icon = New FrameworkElementFactory(GetType(ApplyDark))
        End Select

        ' Callers may set Height again on the returned factory. The later value replaces this one,
        ' which is how the single-message path ends up with 20x20 icons.
        If icon IsNot Nothing Then icon.SetValue(FrameworkElement.HeightProperty, 16.0R)

        Return icon
    End Function

    ''' <summary>
    ''' Returns a <see cref="DataTemplate"/> for the provided 
    ''' <see cref="BatchModeItemMessagePresenter"/>, or <c>Nothing</c> if the 
    ''' <paramref name="message"/> is <c>Nothing</c>.
    ''' </summary>
    ''' <param name="message">
    ''' The <see cref="BatchModeItemMessagePresenter"/> object that will have a 
    ''' <see cref="DataTemplate"/> created for it, or <c>Nothing</c>.
    ''' </param>
    ''' <returns>
    ''' Either a <see cref="DataTemplate"/> for the <paramref name="message"/> or 
    ''' <c>Nothing</c> if the <paramref name="message"/> is <c>Nothing</c>.
    ''' </returns>
    Public Shared Function GetTemplateFor(
       message As BatchModeItemMessagePresenter
    ) As DataTemplate

        ' SelectTemplate passes a TryCast result, so any item that is not a
        ' BatchModeItemMessagePresenter arrives here as Nothing and gets no template.
        If message Is Nothing Then Return Nothing

        Dim template As New DataTemplate
        ' Children of this horizontal StackPanel are laid out left to right in the order they are
        ' appended below.
        Dim factory As New FrameworkElementFactory(GetType(StackPanel))

        factory.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal)

        ' For a rollup, each nonzero count adds an icon followed by a TextBlock, in the order
        ' Info, Warning, Error, Critical. For example, InfoCount 3, WarningCount 0 and ErrorCount
        ' 1 give info icon, "3", error icon, "1". Whether a pair appears is decided once, when the
        ' template is built, but the number itself is bound.
        If TypeOf message Is MultipleItemMessagesMessage Then
            Dim rollup = DirectCast(message, MultipleItemMessagesMessage)
            Dim label As FrameworkElementFactory = Nothing

            If rollup.InfoCount > 0 Then
                factory.AppendChild(GetIcon(LogLevel.Info))

                label = New FrameworkElementFactory(GetType(TextBlock))
                ' The binding path resolves against the DataContext of the instantiated template,
                ' which is the rollup message itself. The 2.5 top margin lowers the text to line
                ' up with the 16-high icon.
                label.SetBinding(TextBlock.TextProperty, New Binding("InfoCount"))
                label.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 2.5, 0, 0))
                factory.AppendChild(label)
            End If

            If rollup.WarningCount > 0 Then
                factory.AppendChild(GetIcon(LogLevel.Warning))

                label = New FrameworkElementFactory(GetType(TextBlock))
                label.SetBinding(TextBlock.TextProperty, New Binding("WarningCount"))
                label.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 2.5, 0, 0))
                factory.AppendChild(label)
            End If

            If rollup.ErrorCount > 0 Then
                factory.AppendChild(GetIcon(LogLevel.Error))

                label = New FrameworkElementFactory(GetType(TextBlock))
                label.SetBinding(TextBlock.TextProperty, New Binding("ErrorCount"))
                label.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 2.5, 0, 0))
                factory.AppendChild(label)
            End If

            If rollup.CriticalCount > 0 Then
                factory.AppendChild(GetIcon(LogLevel.Critical))

                label = New FrameworkElementFactory(GetType(TextBlock))
                label.SetBinding(TextBlock.TextProperty, New Binding("CriticalCount"))
                label.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 2.5, 0, 0))
                factory.AppendChild(label)
            End If
        Else
            ' Any message that is not a rollup shows its own level, text and details.
            Dim icon = GetIcon(message.Level)

            ' GetIcon returns Nothing for unmapped levels, in which case only the text is shown.
            If icon IsNot Nothing Then
                icon.SetValue(FrameworkElement.WidthProperty, 20.0R)
                icon.SetValue(FrameworkElement.HeightProperty, 20.0R)
                factory.AppendChild(icon)
            End If

            Dim label = New FrameworkElementFactory(GetType(TextBlock))
            ' Text and tooltip are copied as fixed values when the template is built rather than
            ' bound. A later change to the message will not show until a new template is selected.
            label.SetValue(TextBlock.TextProperty, message.Message)
            label.SetValue(FrameworkElement.ToolTipProperty, message.DetailedMessage)
            label.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
            factory.AppendChild(label)
        End If

        template.VisualTree = factory

        Return template
    End Function

    ''' <summary>
    ''' A new DataTemplate is built on every call; nothing is cached between items.
    ''' </summary>
    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate
        Return GetTemplateFor(TryCast(item, BatchModeItemMessagePresenter))
    End Function
End Class
''' <summary>
''' A <see cref="TreeGridTemplateColumn"/> that represents a 
''' <see cref="VariableColumnPresenter"/>.
''' </summary>
<CLSCompliant(False)>
Public Class VariableColumn2
    Inherits TreeGridTemplateColumn

    ''' <summary>
    ''' Zero-based position of this column. Nested selectors use it to form per-column binding paths
    ''' such as "Col1" and "CellBackgroundColor1".
    ''' </summary>
    Private _index As Integer
    Private _columnPresenter As VariableColumnPresenter

    Public Sub New(
       columnPresenter As VariableColumnPresenter,
       index As Integer
    )

        Me._columnPresenter = columnPresenter
        Me._index = index

        ' Every column gets a display selector. An edit selector is set only for writable columns,
        ' so read-only columns have no edit template.
        CellTemplateSelector = New VariableColumnTemplateSelector2(_columnPresenter, index)

        If Not columnPresenter.IsReadOnly Then
            EditTemplateSelector = New VariableColumnEditorTemplateSelector2(_columnPresenter, index)
        End If
    End Sub

    ''' <summary>
    ''' Display-cell selector. It builds a container Grid for any TableViewItemPresenter and puts
    ''' the variable's editor inside it only for ItemItemPresenter rows whose Item is set.
    ''' Subclasses change the behaviour through the overridable Create methods.
    ''' </summary>
    Private Class VariableColumnTemplateSelector2
        Inherits TemplateSelector

        Private _index As Integer
        Private _columnPresenter As VariableColumnPresenter

        Public Sub New(
           presenter As VariableColumnPresenter,
           columnIndex As Integer
        )

            Me._columnPresenter = presenter
            Me._index = columnIndex
        End Sub

        Protected ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        Protected ReadOnly Property ColumnPresenter As VariableColumnPresenter
            Get
                Return _columnPresenter
            End Get
        End Property

        Public Overrides Function SelectTemplate(
            item As Object,
            container As DependencyObject
        ) As DataTemplate

            Dim result As New DataTemplate
            ' Returning Nothing here leaves rows that are not TableViewItemPresenter without a
            ' template. Other table rows still get the container, with its background and icons,
            ' but no editor.
            Dim editorContainer = CreateEditorContainer(item)

            If editorContainer Is Nothing Then
                Return Nothing
            End If

            If TypeOf item Is ItemItemPresenter Then
                If TryCast(item, ItemItemPresenter)?.Item IsNot Nothing Then
                    ' The DataContext is set on the container so the editor's bindings resolve
                    ' against CreateDataContext's result. The base version returns the row itself,
                    ' and the editor selector replaces it with an input presenter. Factory values
                    ' are applied only when the template is instantiated, so setting this after
                    ' building the container is fine.
                    Dim dc = CreateDataContext(item)

                    editorContainer.SetValue(FrameworkElement.DataContextProperty, dc)

                    Dim editor = CreateEditor(item)
                    If editor IsNot Nothing Then
                        editorContainer.AppendChild(editor)
                    End If
                End If
            End If

            result.VisualTree = editorContainer

            Return result
        End Function
        Protected Overridable Function CreateDataContext(
           item As Object
        ) As Object
            Return item
        End Function
        ''' <summary>
        ''' Builds a small Grid with error, warning and information icons in columns 0 to 2. Each
        ''' icon is collapsed unless its level bit is set in the row's ColumnValidationLevel{index}
        ''' value. The grid's tooltip shows the row's ColumnValidationMessage{index}.
        ''' </summary>
        Protected Overridable Function CreateErrorIcon() As FrameworkElementFactory
            Dim errorGrid = New FrameworkElementFactory(GetType(Grid))
            errorGrid.AddHandler(FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf AddErrorColumnDefinitions))

            Dim errorIcon = New FrameworkElementFactory(GetType(TableErrorLight))
            errorGrid.AppendChild(errorIcon)
            errorIcon.SetValue(Grid.ColumnProperty, 0)

            ' Per-column property name on the row; for index 2 the path is
            ' "ColumnValidationLevel2".
            Dim varboundName As String = $"ColumnValidationLevel{_index}"

            Dim getStyleFor As Func(Of ValidationLevel, Style) =
                Function(level As ValidationLevel) As Style

                    Dim gridStyle As New Style With {.TargetType = GetType(Grid)}

                    ' The converter tests the bound value against this level's mask. When the test
                    ' gives False, the trigger collapses the element. For example, with a mask of
                    ' 2, a bound value of 6 gives 2 And 6 = 2, so True and the icon stays visible.
                    ' A bound value of 4 gives 0, so False and the icon is collapsed.
                    Dim m = New BitmaskConverter(level)
                    Dim trigger = New DataTrigger With {
                        .Binding = New Binding(varboundName) With {
                            .Converter = m
                        },
                        .Value = False
                    }

                    trigger.Setters.Add(New Setter(UIElement.VisibilityProperty, Visibility.Collapsed))
                    gridStyle.Triggers.Add(trigger)

                    Return gridStyle
                End Function

            errorIcon.SetValue(FrameworkElement.StyleProperty, getStyleFor(ValidationLevel.Error))

            Dim warningIcon = New FrameworkElementFactory(GetType(TableWarningLight))
            warningIcon.SetValue(FrameworkElement.StyleProperty, getStyleFor(ValidationLevel.Warning))
            errorGrid.AppendChild(warningIcon)
            warningIcon.SetValue(Grid.ColumnProperty, 1)

            Dim informationIcon = New FrameworkElementFactory(GetType(TableInfoLight))
            informationIcon.SetValue(FrameworkElement.StyleProperty, getStyleFor(ValidationLevel.Information))
            errorGrid.AppendChild(informationIcon)
            informationIcon.SetValue(Grid.ColumnProperty, 2)

            Dim varMessageName As String = $"ColumnValidationMessage{_index}"
            errorGrid.SetBinding(FrameworkElement.ToolTipProperty, New Binding(varMessageName))

            Return errorGrid
        End Function
        ''' <summary>
        ''' Adds three Auto columns, one per validation icon. Loaded can fire more than once for the
        ''' same element, for example when it re-enters the visual tree, and the Count check stops
        ''' the columns from being added again.
        ''' </summary>
        Private Shared Sub AddErrorColumnDefinitions(sender As Object, e As RoutedEventArgs)
            Dim errorGrid = TryCast(sender, Grid)
            If errorGrid Is Nothing OrElse errorGrid.ColumnDefinitions.Count > 0 Then Return
            errorGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
            errorGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
            errorGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
        End Sub
        ''' <summary>
        ''' Builds the three-column cell Grid: column 0 holds the item-type icon (first column
        ''' only), column 1 holds the editor, and column 2 holds the validation strip or, in the
        ''' editor selector, the reset button. The background is bound per column to
        ''' CellBackgroundColor{index}.
        ''' </summary>
        Protected Overridable Function CreateEditorContainer(
           item As Object
        ) As FrameworkElementFactory
            Dim tableViewItem = TryCast(item, TableViewItemPresenter)

            If tableViewItem Is Nothing Then
                Return Nothing
            End If

            Dim containerGrid = New FrameworkElementFactory(GetType(Grid))

            containerGrid.AddHandler(FrameworkElement.LoadedEvent, New RoutedEventHandler(AddressOf AddContainerColumnDefinitions))

            Dim errorIcon = CreateErrorIcon()

            ' CreateErrorIcon may be overridden to return Nothing, as the editor selector does,
            ' which leaves column 2 free.
            If errorIcon IsNot Nothing Then
                errorIcon.SetValue(Grid.ColumnProperty, 2)
                containerGrid.AppendChild(errorIcon)
            End If

            containerGrid.SetBinding(Panel.BackgroundProperty, New Binding($"CellBackgroundColor{_index}"))

            ' Only the first column shows the item-type icon. Drawing and DrawingSheet share the
            ' same icon, and any unrecognised key falls back to BoxLight.
            If _index = 0 Then
                Dim icon As FrameworkElementFactory
                Select Case tableViewItem.IconResourceKey
                    Case "Part"
                        icon = New FrameworkElementFactory(GetType(PartLight))
                    Case "Assembly"
                        icon = New FrameworkElementFactory(GetType(AssemblyLight))
                    Case "Drawing"
                        icon = New FrameworkElementFactory(GetType(DrawingLight))
                    Case "CutListItem"
                        icon = New FrameworkElementFactory(GetType(CutListItemIcon16x16))
                    Case "DrawingSheet"
                        icon = New FrameworkElementFactory(GetType(DrawingLight))
                    Case Else
                        icon = New FrameworkElementFactory(GetType(BoxLight))
                End Select

                icon.SetValue(Grid.ColumnProperty, 0)
                icon.SetValue(FrameworkElement.WidthProperty, 20.0R)
                icon.SetValue(FrameworkElement.HeightProperty, 20.0R)
                icon.SetValue(FrameworkElement.MarginProperty, New Thickness(0, 0, 3, 0))
                containerGrid.AppendChild(icon)
            End If

            Return containerGrid
        End Function
        ''' <summary>
        ''' Column 0 and column 2 size to their content, and the Star column 1 takes the remaining
        ''' width so the editor stretches. The Count check keeps a repeated Loaded event from adding
        ''' duplicate columns.
        ''' </summary>
        Private Shared Sub AddContainerColumnDefinitions(sender As Object, e As RoutedEventArgs)
            Dim containerGrid = TryCast(sender, Grid)
            If containerGrid Is Nothing OrElse containerGrid.ColumnDefinitions.Count > 0 Then Return
            containerGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)})
            containerGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Star)})
            containerGrid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(1, GridUnitType.Auto)})
        End Sub
        ''' <summary>
        ''' Returns Nothing, leaving the cell without an editor, when the column has no variable or
        ''' the row's Item lacks that variable. When the row has no Item, the HasVariable check is
        ''' skipped and an editor is still built.
        ''' </summary>
        Protected Overridable Function CreateEditor(
           item As Object
        ) As FrameworkElementFactory
            Dim variable = ColumnPresenter.ColumnDefinition.Variable

            If variable Is Nothing Then Return Nothing

            Dim itemPresenter = TryCast(item, ItemItemPresenter)?.Item

            If itemPresenter IsNot Nothing AndAlso
               Not itemPresenter.HasVariable(variable.Id) Then
                Return Nothing
            End If

            Dim variableTypeSection = variable.VariableTypeSection
            Dim columnEntryPresenterName = $"Col{Index}"
            ' Two-way binding to the row's "Col{Index}" property. Only the fallback TextBox uses
            ' it; the other views get no binding here and rely on the inherited DataContext.
            Dim variableBinding = New Binding(columnEntryPresenterName)
            variableBinding.Mode = BindingMode.TwoWay

            Dim controlElement As FrameworkElementFactory
            ' The match uses the exact runtime type, so a subclass of a listed section type falls
            ' through to the plain TextBox.
            Select Case variableTypeSection.GetType()
                Case GetType(ListVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(ListInputView3))

                Case GetType(ToggleVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(ToggleView2))
                    controlElement.SetValue(FrameworkElement.MarginProperty, New Thickness(3, 0, 0, 0))
                    controlElement.SetValue(FrameworkElement.HorizontalAlignmentProperty, System.Windows.HorizontalAlignment.Center)
                    controlElement.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
                    ' This second Margin replaces the earlier 3-pixel one, so the toggle ends up
                    ' with a 20-pixel left margin.
                    controlElement.SetValue(FrameworkElement.MarginProperty, New Thickness(20, 0, 0, 0))

                Case GetType(DateVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(DateView2))

                Case GetType(NumberSequenceVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(NumberSequenceView2))

                Case GetType(TextVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(TextInputView2))

                Case GetType(LabelVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(LabelInputView2))
                    controlElement.SetValue(FrameworkElement.MarginProperty, New Thickness(3, 0, 0, 0))

                Case Else
                    controlElement = New FrameworkElementFactory(GetType(TextBox))
                    controlElement.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
                    controlElement.SetBinding(TextBox.TextProperty, variableBinding)
            End Select

            ' Every editor goes in the star-sized middle column of the container Grid.
            controlElement.SetValue(Grid.ColumnProperty, 1)

            Return controlElement
        End Function
    End Class
    ''' <summary>
    ''' One-way converter that reports whether the bound integer shares any bit with the mask given
    ''' at construction; a null value gives False. ConvertBack throws, so it suits only one-way
    ''' bindings such as the DataTrigger above.
    ''' </summary>
    Public Class BitmaskConverter
        Implements IValueConverter

        Private _value As Integer

        Friend Sub New(value As Integer)
            _value = value
        End Sub


        Public Function Convert(
            value As Object,
            targetType As System.Type,
            parameter As Object,
            culture As System.Globalization.CultureInfo
        ) As Object _
        Implements System.Windows.Data.IValueConverter.Convert

            If value Is Nothing Then
                Return False
            End If

            Dim levels As Integer = CInt(value)

            ' Equivalent to asking whether any bit is set in both values; an overlap of 0 gives
            ' False.
            Return (_value And levels) > 0
        End Function

        Public Function ConvertBack(
            value As Object,
            targetType As System.Type,
            parameter As Object,
            culture As System.Globalization.CultureInfo
        ) As Object _
        Implements System.Windows.Data.IValueConverter.ConvertBack

            Throw New NotImplementedException()

        End Function
    End Class
    ''' <summary>
    ''' Edit-mode selector. It reuses the display layout but binds the cell to a per-row input
    ''' presenter, removes the validation icons, and adds a reset button in column 2.
    ''' </summary>
    Private Class VariableColumnEditorTemplateSelector2
        Inherits VariableColumnTemplateSelector2

        Public Sub New(
           presenter As VariableColumnPresenter,
           columnIndex As Integer
        )
            MyBase.New(presenter, columnIndex)
        End Sub

        ''' <summary>
        ''' Creates an input presenter for this column's variable on the row, and asks it to refresh
        ''' its value with no cancellation. It falls back to the row itself when the column has no
        ''' variable or no presenter is created. It returns Nothing for rows that are not
        ''' ItemItemPresenter.
        ''' </summary>
        Protected Overrides Function CreateDataContext(item As Object) As Object
            Dim section As VariableSection = ColumnPresenter.ColumnDefinition.Variable

            If section Is Nothing Then Return MyBase.CreateDataContext(item)

            Dim itemItem = TryCast(item, ItemItemPresenter)

            If itemItem Is Nothing Then Return Nothing

            Dim variablePresenter = itemItem.CreateInputPresenter(section.Id)

            If variablePresenter Is Nothing Then
                Return MyBase.CreateDataContext(item)
            End If
            variablePresenter.RequestUpdateValue(System.Threading.CancellationToken.None)
            Return variablePresenter
        End Function

        ''' <summary>
        ''' Returning Nothing suppresses the validation strip in edit mode, so column 2 is left for
        ''' the reset button.
        ''' </summary>
        Protected Overrides Function CreateErrorIcon() As FrameworkElementFactory
            Return Nothing
        End Function

        Protected Overrides Function CreateEditorContainer(
           item As Object
        ) As FrameworkElementFactory
            Dim rootElement = MyBase.CreateEditorContainer(item)
            If rootElement Is Nothing Then Return Nothing

            ' The reset button goes in column 2. Its command binds to ClearValueCommand on the
            ' container's DataContext, which is the input presenter from CreateDataContext. The -2
            ' left margin pulls it slightly over the editor.
            Dim resetButton = New FrameworkElementFactory(GetType(Button))
            resetButton.SetValue(Control.VerticalContentAlignmentProperty, VerticalAlignment.Center)
            resetButton.SetValue(ContentControl.ContentProperty, "x")
            resetButton.SetValue(FrameworkElement.CursorProperty, Cursors.Hand)
            resetButton.SetValue(Grid.ColumnProperty, 2)
            resetButton.SetBinding(ButtonBase.CommandProperty, New Binding("ClearValueCommand"))
            resetButton.SetValue(FrameworkElement.WidthProperty, 25.0R)
            resetButton.SetValue(FrameworkElement.MarginProperty, New Thickness(-2, 0, 0, 0))

            rootElement.AppendChild(resetButton)

            Return rootElement
        End Function


        ''' <summary>
        ''' Chooses the same control per variable type as the base CreateEditor. A change to one
        ''' mapping has to be made in both for display and edit cells to match.
        ''' </summary>
        Protected Overrides Function CreateEditor(
           item As Object
        ) As FrameworkElementFactory
            Dim section As VariableSection = ColumnPresenter.ColumnDefinition.Variable

            If section Is Nothing Then Return Nothing

            Dim itemPresenter = TryCast(item, ItemItemPresenter)?.Item

            If itemPresenter IsNot Nothing AndAlso
                Not itemPresenter.HasVariable(section.Id) Then
                Return Nothing
            End If

            Dim variableTypeSection = section.VariableTypeSection
            Dim columnEntryPresenterName = $"Col{Index}"
            Dim variableBinding = New Binding(columnEntryPresenterName)
            variableBinding.Mode = BindingMode.TwoWay

            Dim controlElement As FrameworkElementFactory
            Select Case variableTypeSection.GetType()
                Case GetType(ListVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(ListInputView3))

                Case GetType(ToggleVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(ToggleView2))
                    controlElement.SetValue(FrameworkElement.MarginProperty, New Thickness(3, 0, 0, 0))
                    controlElement.SetValue(FrameworkElement.HorizontalAlignmentProperty, System.Windows.HorizontalAlignment.Center)
                    controlElement.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
                    controlElement.SetValue(FrameworkElement.MarginProperty, New Thickness(20, 0, 0, 0))

                Case GetType(DateVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(DateView2))

                Case GetType(NumberSequenceVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(NumberSequenceView2))

                Case GetType(TextVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(TextInputView2))

                Case GetType(LabelVariableTypeSection)
                    controlElement = New FrameworkElementFactory(GetType(LabelInputView2))
                    controlElement.SetValue(FrameworkElement.MarginProperty, New Thickness(3, 0, 0, 0))

                Case Else
                    controlElement = New FrameworkElementFactory(GetType(TextBox))
                    controlElement.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center)
                    controlElement.SetBinding(TextBox.TextProperty, variableBinding)
            End Select

            controlElement.SetValue(Grid.ColumnProperty, 1)

            Return controlElement
        End Function
    End Class
End Class
''' <summary>
''' Holds the column and variable proxy for one grid cell. The callback passed in runs on disposal,
''' presumably to detach the cell from its owner.
''' </summary>
Public Class ItemGridCellContent2
    Implements IDisposable
    Private _remove As Action
    Private _column As VariableColumnPresenter
    Private _variable As VariableProxy

    Friend Sub New(columnPresenter As VariableColumnPresenter,
                   variableProxy As VariableProxy,
                   remove As Action)

        _column = columnPresenter
        _variable = variableProxy
        _remove = remove
    End Sub

    Public ReadOnly Property Column As VariableColumnPresenter
        Get
            Return _column
        End Get
    End Property

    Public ReadOnly Property Variable As VariableProxy
        Get
            Return _variable
        End Get
    End Property

    ''' <summary>
    ''' Builds an editor presenter for the variable type in the owning grid's current mode. Dispose
    ''' clears both fields, so this must not be called after disposal.
    ''' </summary>
    Public Function CreateEditorPresenter() As InputPresenterBase
        Return _variable.VariableType.CreateEditorPresenter(_column.Grid.Mode)
    End Function

#Region " IDisposable Support "
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The disposedValue guard makes repeated Dispose calls do nothing, so the removal callback
        ' runs at most once.
        If Not disposedValue Then
            If disposing Then
                If _remove IsNot Nothing Then
                    _remove()
                End If

                ' References are cleared after the callback so a disposed cell no longer keeps its
                ' column, variable or owner alive.
                _remove = Nothing
                _column = Nothing
                _variable = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
