Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Markup
Imports System.Xml.Linq
Partial Public Class ProfileTreeControl
    Inherits System.Windows.Controls.UserControl
#Region "Public Properties"

#Region "Elements"
    ''' <summary>
    ''' The tree binds to this through ElementName=TreeViewControl. Each node takes its children
    ''' from Elements, so items are expected to be XElements.
    ''' </summary>
    Public Shared ReadOnly ElementsProperty As DependencyProperty = DependencyProperty.Register("Elements", GetType(System.Collections.IEnumerable), GetType(ProfileTreeControl), New FrameworkPropertyMetadata(Nothing))

    Public Property Elements() As System.Collections.IEnumerable
        Get
            Return GetValue(ElementsProperty)
        End Get
        Set(ByVal value As System.Collections.IEnumerable)
            SetValue(ElementsProperty, value)
        End Set
    End Property
#End Region

#Region "Editor"
    Public ReadOnly Property Editor() As ProfileEditor
        Get
            ' This is Nothing when there is no DataContext, and CType throws when the DataContext
            ' is not a ProfileEditor. The drag, drop, menu and key handlers call into Editor, so
            ' the DataContext must be set first.
            Return CType(Me.DataContext, ProfileEditor)
        End Get
    End Property
#End Region

#Region "Commands"

    Public Shared ReadOnly CommandGroupsProperty As DependencyProperty = DependencyProperty.Register("CommandGroups", GetType(CommandGroupCollection), GetType(ProfileTreeControl), New FrameworkPropertyMetadata(Nothing))

    Public Property CommandGroups() As CommandGroupCollection
        Get
            Return CType(GetValue(CommandGroupsProperty), CommandGroupCollection)
        End Get
        Set(ByVal value As CommandGroupCollection)
            SetValue(CommandGroupsProperty, value)
        End Set
    End Property
#End Region

#Region "SelectedItem"
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(Object), GetType(ProfileTreeControl), New FrameworkPropertyMetadata(Nothing))
    Public Property SelectedItem() As Object
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property
#End Region

#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()
        ' TreeView.SelectedItem is read-only, so the control mirrors it through a binding from the
        ' tree. Setting SelectedItem locally replaces this binding.
        Dim tvBinding As New Binding("SelectedItem")
        tvBinding.Source = ProfileTreeView
        Me.SetBinding(ProfileTreeControl.SelectedItemProperty, tvBinding)
    End Sub
#End Region

#Region "Drag/Drop"

#Region "Bookeeping Variables"
    'Indicates if an element is being dragged
    Private _isDragging As Boolean = False
    Private _elementBeingDragged As XElement = Nothing
    Private _startPoint As Point
#End Region


#Region "TreeView Drag Drop Events"

    Private Sub ProfileTreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)
        ' While something is dragged over the tree, this flag keeps PreviewMouseMove from starting
        ' a drag of its own.
        _isDragging = True
    End Sub

    Private Sub ProfileTreeView_DragLeave(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)
        _isDragging = False
    End Sub

    ''' <summary>
    ''' Called when an object is dropped on an item in the treeview control
    ''' </summary>
    Private Sub ProfileTreeView_Drop(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)
        'Our custom code
        ' called when an item gets dropped
        Dim pop As System.Windows.Point = e.GetPosition(Me)
        Dim element As Windows.IInputElement
        ' The hit test returns the deepest element under the pointer, usually the template's
        ' TextBlock. Its DataContext is the item's XElement, inherited from the container.
        element = Me.InputHitTest(pop)
        If Not element Is Nothing Then
            Dim targetFrameworkElement As FrameworkElement

            targetFrameworkElement = CType((element), FrameworkElement)

            'Get the original source of the treeview
            Dim targetElement As XElement
            targetElement = TryCast(targetFrameworkElement.DataContext, XElement)
            Dim sourceElement As Object
            sourceElement = Nothing
            'Whats the source supposed to bee?
            If e.Data.GetDataPresent(GetType(XElement)) Then
                Try
                    sourceElement = DirectCast(e.Data.GetData(GetType(XElement)), XElement)
                Catch ex As Exception
                    If e.Data.GetDataPresent(System.Windows.DataFormats.Text) Then
                        sourceElement = XElement.Parse(CStr(e.Data.GetData(DataFormats.Text)))
                    End If
                End Try
            ElseIf e.Data.GetDataPresent(DataFormats.Text) Then
                'Must be string data
                Try
                    sourceElement = XElement.Parse(CStr(e.Data.GetData(DataFormats.Text)))
                Catch ex As Exception
                    sourceElement = Nothing
                End Try
            ElseIf e.Data.GetDataPresent(GetType(CreateXmlElementCommand)) Then
                sourceElement = DirectCast(e.Data.GetData(GetType(CreateXmlElementCommand)), CreateXmlElementCommand)
            ElseIf e.Data.GetDataPresent(GetType(ComponentProcessorCommand)) Then
                sourceElement = DirectCast(e.Data.GetData(GetType(ComponentProcessorCommand)), CreateXmlElementCommand)
            End If

            'Make sure we get both source and target elements
            If Not (targetElement Is Nothing) And Not (sourceElement Is Nothing) Then
                ' The type match is exact, so only a plain XElement takes this branch. Commands
                ' are accepted only when they derive from CreateXmlElementCommand, and any other
                ' object is ignored.
                If sourceElement.GetType() Is GetType(XElement) Then
                    Editor.DoDrop(targetElement, DirectCast(sourceElement, XElement), e.Effects, e.KeyStates)
                ElseIf GetType(CreateXmlElementCommand).IsAssignableFrom(sourceElement.GetType) Then
                    Editor.DoDrop(targetElement, DirectCast(sourceElement, CreateXmlElementCommand), e.Effects, e.KeyStates)
                End If
            End If
        End If
        ' Both flags are reset whatever the drop did, so the next press can start a fresh drag.
        _isContextMenuOpened = False
        _isDragging = False
    End Sub

    Private Sub ProfileTreeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)
        'Our custom code

        'Lets find the treeviewitem that the mouse is over
        Dim pop As System.Windows.Point = e.GetPosition(Me)
        Dim element As Windows.IInputElement
        element = Me.InputHitTest(pop)
        'If were not hovering over an item then no drops are allowed
        If element Is Nothing Then
            e.Effects = DragDropEffects.None
        Else
            'Lets figure out if the item were hovering over is a valid drop target based on our criteria
            Dim targetFrameworkElement As FrameworkElement
            targetFrameworkElement = CType((element), FrameworkElement)
            Try
                'Is the element being dragged onto a treeviewitem
                'Get the original source of the treeview
                Dim targetElement As XElement = TryCast(targetFrameworkElement.DataContext, XElement)
                Dim sourceElement As Object = Nothing
                'Whats the source supposed to bee?
                If e.Data.GetDataPresent(GetType(XElement)) Then
                    Try
                        sourceElement = DirectCast(e.Data.GetData(GetType(XElement)), XElement)
                    Catch ex As Exception
                        If e.Data.GetDataPresent(System.Windows.DataFormats.Text) Then
                            'we get the raw data here we need to convert it to an xelement
                            sourceElement = XElement.Parse(CStr(e.Data.GetData(DataFormats.Text)))
                        End If
                    End Try

                ElseIf e.Data.GetDataPresent(DataFormats.Text) Then
                    'Must be string data
                    sourceElement = XElement.Parse(CStr(e.Data.GetData(DataFormats.Text)))
                ElseIf e.Data.GetDataPresent(GetType(CreateXmlElementCommand)) Then
                    sourceElement = CType(e.Data.GetData(GetType(CreateXmlElementCommand)), Command)
                ElseIf e.Data.GetDataPresent(GetType(ComponentProcessorCommand)) Then
                    sourceElement = CType(e.Data.GetData(GetType(ComponentProcessorCommand)), Command)
                Else
                    sourceElement = Nothing
                End If

                'Make sure we get both source and target elements
                If targetElement Is Nothing Or sourceElement Is Nothing Then
                    e.Effects = DragDropEffects.None
                Else
                    If sourceElement.GetType() Is GetType(XElement) Then
                        ' AllowedEffects is what the drag source permits. The effect chosen here
                        ' becomes e.Effects, which Drop then passes to DoDrop.
                        e.Effects = Editor.CanDrop(targetElement, DirectCast(sourceElement, XElement), e.AllowedEffects, e.KeyStates)
                    ElseIf GetType(CreateXmlElementCommand).IsAssignableFrom(sourceElement.GetType) Then
                        e.Effects = Editor.CanDrop(targetElement, DirectCast(sourceElement, CreateXmlElementCommand), e.AllowedEffects, e.KeyStates)
                    End If
                End If


            Catch ex As Exception
                ' Failures while working out the effect are logged and swallowed, so a bad payload
                ' does not end the drag. In that case e.Effects is left as it was.
                Debug.WriteLine(ex.Message)
                Debug.WriteLine(ex.StackTrace)
            End Try
        End If

        ' Marked handled so the tree's own DragOver handling does not replace the effect chosen
        ' here.
        e.Handled = True
    End Sub

    Private Sub ProfileTreeView_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        'Our custom code
        ' get the position of the mouse relative to the tree view control
        ' Determine if a drag and drop event should be started
        If e.LeftButton = Input.MouseButtonState.Pressed And _
            Not _isDragging And _
            Not _isContextMenuOpened Then

            Dim pop As System.Windows.Point = e.GetPosition(Me)

            'Check we are far enough away from the last down point before we decide to starting working out whether we should be dragging
            If (System.Math.Abs(pop.X - _startPoint.X) > SystemParameters.MinimumHorizontalDragDistance) Or (System.Math.Abs(pop.Y - _startPoint.Y) > SystemParameters.MinimumVerticalDragDistance) Then

                If Not _elementBeingDragged Is Nothing Then
                    'Check to see if the element will support dragging
                    Dim allowedDragEffects As DragDropEffects
                    ' Only the Move and Copy bits of the answer from CanDrag are passed on to
                    ' DoDragDrop. Any other flags are dropped.
                    allowedDragEffects = Editor.CanDrag(_elementBeingDragged)
                    If allowedDragEffects <> System.Windows.DragDropEffects.None Then
                        'Set our flag to indicate that we are now dragging, this is checked in our dragover event handler
                        _isDragging = True
                        Try
                            'Start the drag operation with the element being dragged as the data
                            Dim d As DataObject = New DataObject(_elementBeingDragged)
                            d.SetData(System.Windows.DataFormats.Text, _elementBeingDragged.ToString)
                            Dim effects As DragDropEffects
                            Dim aEffects As DragDropEffects = DragDropEffects.None
                            'Get allowed effects
                            If (allowedDragEffects And DragDropEffects.Move) = DragDropEffects.Move Then
                                aEffects = aEffects Or DragDropEffects.Move
                            End If
                            If (allowedDragEffects And DragDropEffects.Copy) = DragDropEffects.Copy Then
                                aEffects = aEffects Or DragDropEffects.Copy
                            End If
                            ' Use effects to show what can be done, how can the user change their mind while dragging
                            effects = DragDrop.DoDragDrop(Me, d, aEffects)
                        Catch ex As Exception
                            Debug.WriteLine(ex.Message)
                            Debug.WriteLine(ex.Message)
                            Throw
                        Finally
                            ' The flag is cleared even when the drag throws; the exception is
                            ' rethrown after logging.
                            _isDragging = False
                        End Try
                    End If
                End If
            End If

        End If
    End Sub

    Private Sub ProfileTreeView_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim pop As System.Windows.Point = e.GetPosition(Me)
        Dim element As Windows.IInputElement
        element = Me.InputHitTest(pop)
        'Make sure we click on a valid object/item
        If Not element Is Nothing Then
            Dim tg As FrameworkElement = TryCast(element, FrameworkElement)
            If tg Is Nothing Then
                Return
            End If
            'Save our starting point and whats getting dragged
            _startPoint = e.GetPosition(Me)
            ' This is Nothing when the pressed element's DataContext is not an XElement, and then
            ' no drag can start from this press.
            _elementBeingDragged = TryCast(tg.DataContext, XElement)

            'Reset our context menu flag used to ensure a drag is not initiated from  a contextmenu mouse click

            _isContextMenuOpened = False
        End If
    End Sub

    Private Sub ProfileTreeView_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        _isDragging = False
        ' Clearing this on release keeps a later mouse move from starting a drag with a stale
        ' element.
        _elementBeingDragged = Nothing
    End Sub
#End Region

#End Region

#Region "SelectedItemChanged Event"
    Public Event SelectedItemChanged(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Object))
    Private Sub ProfileTreeView_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))
        ' This is raised again with this control as sender. OldValue and NewValue are the bound
        ' data items, not the TreeViewItems.
        RaiseEvent SelectedItemChanged(Me, e)
    End Sub


#End Region

#Region "GetContextMenu"

#Region "Book Keeping Variables"
    'Used to ignore dragging when the context menu opens
    Private _isContextMenuOpened As Boolean = False
#End Region
    Private Sub ProfileTreeView_PreviewMouseRightButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)


        Dim fe As FrameworkElement = TryCast(e.OriginalSource, FrameworkElement)
        If Not fe Is Nothing Then
            Dim xe As XElement = TryCast(fe.DataContext, XElement)
            If Not (xe Is Nothing) Then

                ' The clicked node is selected before the menu opens, because ContextMenuOpening
                ' builds its menu from the editor's selected item.
                SelectItem(ProfileTreeView, xe)

            End If
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Searches depth-first through generated containers only. ContainerFromItem returns Nothing
    ''' for items whose containers do not exist yet, such as children of collapsed nodes, so those
    ''' subtrees are skipped and the result is False. XElement compares by reference, so the node
    ''' found is the same instance, not an equal-looking copy.
    ''' </summary>
    Private Function SelectItem(ByVal parentContainer As ItemsControl, ByVal item As XElement) As Boolean
        Dim currentContainer As TreeViewItem
        ' Parse through the current container items
        For Each i As Object In parentContainer.Items

            'Get the container for the current item
            currentContainer = CType(parentContainer.ItemContainerGenerator.ContainerFromItem(i), TreeViewItem)
            If Not currentContainer Is Nothing Then
                'Is this the container we want?
                If i.Equals(item) Then
                    currentContainer.IsSelected = True
                    currentContainer.BringIntoView()
                    ' Focus is moved to the node so that a following Delete key press reaches this
                    ' tree.
                    currentContainer.Focus()
                    Return True
                Else
                    'No this isnt what we want
                    ' Check the container for sub containers that may have what we want
                    If currentContainer.HasItems Then
                        If SelectItem(currentContainer, item) = True Then
                            Return True
                        End If
                    End If

                End If
            End If
        Next
        Return False

    End Function

#Region "Using virtualizing stackpanel"

    Private Sub ContextMenu_ContextMenuOpening(ByVal sender As Object, ByVal e As System.Windows.Controls.ContextMenuEventArgs)
        ' The flag is set before any early return. Every menu opening then blocks drag starts
        ' until the next left-button press resets it.
        _isContextMenuOpened = True
        Dim element As FrameworkElement = TryCast(e.OriginalSource, FrameworkElement)
        If element Is Nothing Then
            Return
        End If
        ' A menu that already has items is kept as it is, and only an element with no menu or an
        ' empty one gets a new one.
        If Not (element.ContextMenu Is Nothing) Then
            If element.ContextMenu.Items.Count > 0 Then
                Return
            End If
        End If

        If Editor.SelectedItem Is Nothing Then
            Return
        Else
            Dim xe As XElement
            xe = Editor.SelectedItem
            'Create a menu and bind it to the element
            Dim s As ContextMenu
            s = GetContextMenuFor(xe)

            element.ContextMenu = GetContextMenuFor(xe)
            ' The menu is attached after WPF has already looked for one. It is therefore opened by
            ' hand, and the event is marked handled.
            element.ContextMenu.IsOpen = True
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Creates a context menu for the parent element passed in
    ''' </summary>
    Private Function GetContextMenuFor(ByVal parentElement As XElement) As ContextMenu
        Dim cm As New ContextMenu
        Dim ce As System.Xml.Schema.XmlSchemaElement()
        ce = Editor.GetValidChildElements(parentElement)

        If ce.Count > 0 Then
        End If


        Return cm
    End Function
    Private Sub Foo()

    End Sub
#Region "Menu Handlers"

    Private Sub ContextMenuItem_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        'Create and execute the command
        Dim cmd As Command = DirectCast(DirectCast(sender, FrameworkElement).DataContext, Command)
        ' The command runs with the editor as its argument. DataContext holds the command set when
        ' the item was created.
        cmd.Execute(Editor)
    End Sub

    ''' <summary>
    ''' The header has a fixed 18-pixel icon column and a star-sized text column. A Nothing command
    ''' gives Nothing back.
    ''' </summary>
    Private Function CreateMenuContentForCommmand(ByVal c As Command) As MenuItem
        If Not c Is Nothing Then

            'Create the new menu item
            Dim mni As New MenuItem()
            Dim g As New Grid()
            Dim cd As New ColumnDefinition()
            cd.Width = New GridLength(18)
            g.ColumnDefinitions.Add(cd)
            g.ColumnDefinitions.Add(New ColumnDefinition())
            Dim ic As New ContentControl()
            ic.Height = 18
            ic.Width = 18
            ic.Padding = New Thickness(0, 1, 2, 0)
            ic.IsEnabled = False
            ic.Content = IconFactory.CreateIcon(c)
            Dim tb As New TextBlock()
            tb.Padding = New Thickness(2, 1, 0, 1)

            tb.Text = c.Title
            g.Children.Add(ic)
            g.Children.Add(tb)
            Grid.SetColumn(ic, 0)
            Grid.SetColumn(tb, 1)
            'Add the click handler
            mni.AddHandler(MenuItem.PreviewMouseLeftButtonDownEvent, New RoutedEventHandler(AddressOf ContextMenuItem_PreviewMouseLeftButtonDown))
            mni.Header = g
            mni.DataContext = c
            Return mni
        End If
        Return Nothing
    End Function

#End Region

    Private Sub Grid_ContextMenuClosing(ByVal sender As Object, ByVal e As System.Windows.Controls.ContextMenuEventArgs)

    End Sub
#End Region

#End Region

    Private Sub ProfileTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Input.Key.Delete Then
            ' Deletes whatever the editor holds as its selected item.
            Editor.DeleteSelectedItem()
        End If
    End Sub

#Region "Change the namctoverlay stringresource when the datacontext changes"
    Protected Overloads Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        'Our custom code
        MyBase.OnPropertyChanged(e)

        If e.Property Is DataContextProperty Then
            If Not (e.NewValue Is Nothing) Then
                Dim editor As ProfileEditor = TryCast(e.NewValue, ProfileEditor)
                If Not (editor Is Nothing) Then
                    'Get the converter and set the stringresources to the editors stringsetting
                    Dim converter As ProfileElementNameConverter
                    converter = CType(Resources("ElementNameConverter"), ProfileElementNameConverter)
                    converter.StringResource = editor.Strings


                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only top-level items are searched, by local name alone, so any namespace is ignored and the
    ''' first match wins. Every top-level item must be an XElement for this loop.
    ''' </summary>
    Public Sub ExpandModes()
        If Not ProfileTreeView.HasItems Then
            Return
        End If

        Dim modeTVI As TreeViewItem = Nothing

        For Each tvi As XElement In ProfileTreeView.Items
            If tvi.Name.LocalName = "Modes" Then
                modeTVI = TryCast(ProfileTreeView.ItemContainerGenerator.ContainerFromItem(tvi), TreeViewItem)
                Exit For
            End If
        Next

        If Not modeTVI Is Nothing Then
            ExpandTreeViewItem(modeTVI)
        End If


    End Sub

#Region "Non-virtualized stack panel"
    ''' <summary>
    ''' Expands this node, forces template and layout so child containers exist, then recurses into
    ''' each child. The result is that the whole subtree is expanded.
    ''' </summary>
    Private Sub ExpandTreeViewItem(ByVal tvi As TreeViewItem)
        tvi.SetValue(TreeViewItem.IsExpandedProperty, True)
        'We need to ensure the templates have been applied as this may not have happened yet
        tvi.ApplyTemplate()
        Dim ip As ItemsPresenter = TryCast(tvi.Template.FindName("ItemsHost", tvi), ItemsPresenter)
        If Not ip Is Nothing Then
            ip.ApplyTemplate()
        Else
            ip = TryCast(FindVisualChild(GetType(ItemsPresenter), tvi), ItemsPresenter)
            If ip Is Nothing Then
                ' Forces a synchronous layout pass so the ItemsPresenter gets created.
                tvi.UpdateLayout()
                ip = TryCast(FindVisualChild(GetType(ItemsPresenter), tvi), ItemsPresenter)
            End If
        End If

        If ip Is Nothing Then
            Return
        End If


        'get the first child from the ItemsPresenter
        Dim itemsPanel As Panel = TryCast(VisualTreeHelper.GetChild(ip, 0), Panel)
        If itemsPanel Is Nothing Then
            Return
        End If
        itemsPanel.BringIntoView()

        Dim children As UIElementCollection = itemsPanel.Children
        ' BringIndexIntoView on this panel type makes the child container exist before
        ' ContainerFromIndex is called. With other panels, children that have no container yet are
        ' skipped.
        Dim myVirtualizingStackPanel As MyVirtualizingStackPanel = TryCast(itemsPanel, MyVirtualizingStackPanel)

        For i As Integer = 0 To tvi.Items.Count - 1
            Dim tvItem As TreeViewItem
            If Not (myVirtualizingStackPanel Is Nothing) Then
                myVirtualizingStackPanel.BringIntoView(i)
                tvItem = CType(tvi.ItemContainerGenerator.ContainerFromIndex(i), TreeViewItem)
            Else
                'For Panels that drive from panel this works
                tvItem = CType(tvi.ItemContainerGenerator.ContainerFromIndex(i), TreeViewItem)
                If Not tvItem Is Nothing Then
                    tvItem.BringIntoView()
                End If
            End If


            If Not tvItem Is Nothing Then
                ExpandTreeViewItem(tvItem)
            End If

        Next
    End Sub


    ''' <summary>
    ''' Depth-first search for an exact type match, where subclasses do not count. The first match
    ''' found is returned.
    ''' </summary>
    Private Function FindVisualChild(ByVal t As Type, ByVal v As Visual) As Visual
        For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(v) - 1
            Dim c As Visual = TryCast(VisualTreeHelper.GetChild(v, i), Visual)
            If Not (c Is Nothing) Then
                If c.GetType().Equals(t) Then
                    'MATCH!
                    Return c
                End If

                Dim result = FindVisualChild(t, c)
                If Not result Is Nothing Then
                    Return result
                End If

            End If

        Next
        Return Nothing
    End Function
#End Region

End Class


Public Class MyVirtualizingStackPanel
    Inherits VirtualizingStackPanel

    ''' <summary>
    ''' Exposes the protected BringIndexIntoView so ExpandTreeViewItem can call it.
    ''' </summary>
    Public Sub BringIntoView(ByVal index As Integer)
        MyBase.BringIndexIntoView(index)
    End Sub

End Class

''' <summary>
''' values(0) is the parent width and values(1) is the XElement. A numeric Width attribute is used
''' as it stands. Otherwise the width left over after the numeric sibling widths is shared equally
''' among the siblings without one, the element itself included. For example, with a parent of 300
''' and siblings with Width="100", Width="*" and no Width, the total is 100 and there are 2 auto
''' siblings, so each gets 100.
''' </summary>
Public Class WidthConverter
    Implements IMultiValueConverter

    Public Function Convert(ByVal values() As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert


        Dim parentWidth As Double = Double.NaN
        Dim xe As XElement = Nothing
        If values.Count < 2 Then
            Return Binding.DoNothing
        Else
            Try
                ' A value that is not a Double or an XElement throws here, and the target keeps
                ' its previous value.
                parentWidth = CType(values(0), Double)
                xe = DirectCast(values(1), XElement)
            Catch ex As Exception
                Trace.WriteLine("Unable to convert control width.")
                Return Binding.DoNothing
            End Try

            If (Not xe Is Nothing) Then
                If Not Double.IsNaN(parentWidth) Then
                    'Lets work out the width for our xcontrol
                    'If the control has a width defined then use it, otherwise
                    ' calculate it from the number of auto-width controls
                    Dim s As String
                    s = "*"
                    If Not xe.Attribute("Width") Is Nothing Then
                        s = xe.Attribute("Width").Value
                    End If
                    'Does this element have a width?
                    If IsNumeric(s) Then
                        Return Double.Parse(s)
                    End If

                    'We need to calculate it from the parent
                    Dim parent As XElement
                    parent = xe.Parent

                    Dim i As Integer
                    i = parent.Elements.Count
                    Dim numberOfAutoElements As Integer = 0
                    Dim totalWidth As Double = 0
                    For Each e As XElement In parent.Elements
                        If e.Attribute("Width") Is Nothing OrElse Not IsNumeric(e.Attribute("Width").Value) Then
                            numberOfAutoElements += 1
                        Else
                            totalWidth += Double.Parse(e.Attribute("Width").Value)
                        End If
                    Next

                    'The number of auto elements is now figured out
                    'Each auto element has a width calculated from the parent width less the
                    'sum of all the known element widths divided by the number of elements

                    If numberOfAutoElements > 0 Then

                        Dim autoWidth As Double = 0
                        autoWidth = (parentWidth - totalWidth) / (numberOfAutoElements)
                        ' Fixed widths can add up to more than the parent, for example 200 inside
                        ' 150, so the result is clamped at 0.
                        If autoWidth < 0 Then
                            autoWidth = 0
                        End If
                        Return autoWidth
                    End If

                End If
            End If
        End If

        ' DoNothing leaves the target value unchanged.
        Return Binding.DoNothing
    End Function

    ''' <summary>
    ''' One DoNothing per target, so nothing is written back to the sources.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Dim v As New List(Of Object)
        For Each t As Type In targetTypes
            v.Add(Binding.DoNothing)
        Next
        Return v.ToArray
    End Function

End Class
