Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

''' <summary>
''' View for the Profile editor
''' </summary>
<Interfaces.Application.Represents(GetType(ProfileEditorModePresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Class ProfileEditorModeView2
	Implements IView

#Region "Private variables used in dragging a section item up and down the tree"

	''' <summary>
	''' Location on mouse down (location of profile section from which drag will start
	''' </summary>
	Private _dragStartPoint As Point

	' we need a copy of the dragged item in the mouse up event to know if the drag is complete
	Dim _draggedItem As IDragDropItem
#End Region

#Region "Auto scroll settings"

	Private Const AutoScrollEdgeThreshold As Double = 50.0  ' Hot zone distance from top/bottom edge
	Private Const AutoScrollSpeed As Double = 15.0         ' Maximum scroll step in pixels

#End Region


	''' <summary>
	''' Maps this view instance to the IView interface for communication with the presenter
	''' without the need to cast
	''' </summary>
	Public Shadows Property Presenter As IPresenter Implements IView.Presenter
		Get
			' Throws if the DataContext was set to something that is not an IPresenter.
			Return CType(Me.DataContext, IPresenter)
		End Get
		Set(value As IPresenter)
			Me.DataContext = value
		End Set
	End Property

	''' <summary>
	''' Used to make updatable bindings from the source to the datacontext,
	''' </summary>
	''' <param name="e">Details about the event</param>
	Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
		MyBase.OnPropertyChanged(e)
		If e.Property Is FrameworkElement.DataContextProperty Then
			If e.OldValue IsNot Nothing Then
				' A new delegate for the same method and instance compares equal, so this
				' detaches the handler added for the old presenter. Both casts require the
				' DataContext to be a ProfileEditorModePresenter; any other type throws here.
				RemoveHandler DirectCast(e.OldValue, ProfileEditorModePresenter).PropertyChanged, New PropertyChangedEventHandler(AddressOf PresenterPropertyChanged)
			End If
			If e.NewValue IsNot Nothing Then
				AddHandler DirectCast(e.NewValue, ProfileEditorModePresenter).PropertyChanged, New PropertyChangedEventHandler(AddressOf PresenterPropertyChanged)
			End If
		End If

	End Sub

	''' <summary>
	''' Used to handle PropertyChanged events from the presenter which affect the display
	''' </summary>
	''' <param name="sender">Instance of the presenter class raising the event</param>
	''' <param name="e">Details about the property which changed</param>
	Private Sub PresenterPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
		Dim modePresenter As ProfileEditorModePresenter = CType(Me.Presenter, ProfileEditorModePresenter)

		Select Case e.PropertyName

			Case "SelectedProfileSection"
				Me.SetSelectedSectionPresenter(Me.ProfileSectionTreeView, modePresenter.SelectedProfileSection)

			Case "SelectedTab"
				Dim tabCount As Integer = Me.Tabs.Items.Count
				Dim selectedIndex As Integer = modePresenter.SelectedTab
				If selectedIndex >= 0 And selectedIndex < tabCount Then
					Me.Tabs.SelectedIndex = selectedIndex
					' One TreeViewContainerGrid is shared by all tabs and moved into the
					' selected one. It must be detached from its current TabItem first,
					' because an element can be the content of only one parent at a time.
					DirectCast(Me.TreeViewContainerGrid.Parent, ContentControl).Content = Nothing
					DirectCast(Me.Tabs.Items(selectedIndex), TabItem).Content = Me.TreeViewContainerGrid
				End If
		End Select
	End Sub

	''' <summary>
	''' Selects a section or its parent container if the section is nested in a parent section. 
	''' This method expects to be called from TrySetSelectedProfileSection in a parent section
	''' In the ProfileEditorModePresenter class. 
	''' </summary>
	''' <param name="parent">Items Control container for the items in each level of the tree. On the top level call with the TreeView</param>
	''' <param name="item">The deepest found presenter.</param>
	''' <returns><c>True</c> if the item was found, <c>False</c> otherwise.</returns>
	Private Function SetSelectedSectionPresenter(parent As ItemsControl, item As ProfileSectionPresenter) As Boolean
		If parent Is Nothing Or item Is Nothing Then Return False

		' ContainerFromItem finds only direct children whose containers are generated. An item
		' under a collapsed or not yet generated container gives Nothing at every level, so
		' the search returns False without selecting anything.
		Dim itemContainer As TreeViewItem = parent.ItemContainerGenerator.ContainerFromItem(item)

		' If the container is not found this means it is a nested child of a parent conatiner
		' I investigate the parent container recursively until the item is found
		If itemContainer Is Nothing Then

			' Iterate the children and find the parent
			For Each sectionPresenter As ProfileSectionPresenter In parent.Items
				' Virtualization parent
				Dim vParent As ItemsControl = parent.ItemContainerGenerator.ContainerFromItem(sectionPresenter)

				' Recursive call to identify if the nested section is here.
				Dim result As Boolean = SetSelectedSectionPresenter(vParent, item)
				If result Then Return True
			Next

			Return False
		End If

		itemContainer.BringIntoView()
		itemContainer.Focus()
		itemContainer.IsSelected = True

		Return True

	End Function


	''' <summary>
	''' Used to manage drag of section up or down in the profile tree
	''' 
	''' </summary>
	''' <param name="sender">The treeview in which the drag occurred</param>
	''' <param name="e">Details about the drag event.</param>
	Private Sub ProfileSectionTreeView_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles ProfileSectionTreeView.PreviewMouseDown
		Dim item As DependencyObject = TryCast(Me.ProfileSectionTreeView.InputHitTest(e.GetPosition(Me.ProfileSectionTreeView)), DependencyObject)
		If item IsNot Nothing Then

			'Find the TreeViewItem in the ancestor chain
			While item IsNot Nothing AndAlso item.[GetType]() IsNot GetType(System.Windows.Controls.TreeViewItem)
				item = VisualTreeHelper.GetParent(item)
			End While

			If item IsNot Nothing Then
				Dim modePresenter As ProfileEditorModePresenter = DirectCast(Me.Presenter, ProfileEditorModePresenter)
				Dim clickedItem As TreeViewItem = TryCast(item, TreeViewItem)
				' The clicked item's DataContext must be a ProfileSectionPresenter, otherwise
				' this cast throws.
				Dim sectionPresenter As ProfileSectionPresenter = DirectCast(clickedItem.DataContext, ProfileSectionPresenter)
				' The tree item is selected only when the presenter accepts the section.
				If modePresenter.TrySetSelectedProfileSection(sectionPresenter) Then clickedItem.IsSelected = True

				' ButtonState belongs to the button that raised the event, so together with
				' RightButton this means the right button was just pressed.
				If (e.ButtonState = MouseButtonState.Pressed And e.RightButton = MouseButtonState.Pressed) Then

					Trace.WriteLine("Will open context menu")
					' The menu is built and opened through the dispatcher, so it appears only
					' after this handler and the rest of the mouse-down routing have finished,
					' including the selection above.
					Dispatcher.CurrentDispatcher.BeginInvoke(Sub()
																 Trace.WriteLine("Should open context menu")
																 Dim menu As New ContextMenu()
																 Dim presenterContextMenu = sectionPresenter.CreateContextMenu()
																 menu.DataContext = presenterContextMenu
																 menu.ItemsSource = presenterContextMenu.Children
																 menu.PlacementTarget = clickedItem
																 ' The indexer looks only in this control's own
																 ' resource dictionary and its merged dictionaries,
																 ' not in parent or application resources; a missing
																 ' key gives Nothing.
																 menu.ItemContainerStyle = Resources("ContextMenuItemContainerStyle")
																 menu.ItemTemplate = Resources("ContextMenuItemTemplate")
																 menu.IsOpen = True
															 End Sub)
				End If

			End If
		End If

		If e.LeftButton = MouseButtonState.Pressed Then
			' Get the selected profile section on which the drag will be initiated
			_dragStartPoint = e.GetPosition(Me.ProfileSectionTreeView)
			Dim dragItem = GetDragDropItem(_dragStartPoint)
			' Items that allow no drag effect are never recorded, so MouseMove will not start
			' a drag for them.
			If dragItem IsNot Nothing AndAlso dragItem.AllowedEffects <> DragDropEffects.None Then
				' Dragging is allowed.
				Me._draggedItem = dragItem
			End If
		End If

	End Sub

	''' <summary>
	''' Used to end drag of section up or down in the profile tree when left mouse is released
	''' 
	''' </summary>
	''' <param name="sender">The treeview in which the drag occurred</param>
	''' <param name="e">Details about the drag event.</param>
	Private Sub ProfileSectionTreeView_MouseUp(sender As Object, e As MouseButtonEventArgs)
		' Clear drag settings
		Me._dragStartPoint = Nothing
		' Point is a structure, so Nothing resets it to (0, 0); _draggedItem being Nothing is
		' what marks that no drag is pending.
		Me._draggedItem = Nothing
	End Sub

	''' <summary>
	''' Used to start dragging a section when the mouse moves with the left button pressed
	''' </summary>
	''' <param name="sender">The treeview in which the mouse moved</param>
	''' <param name="e">Details about the mouse event.</param>
	Private Sub ProfileSectionTreeView_MouseMove(sender As Object, e As MouseEventArgs)
		If (e.LeftButton = MouseButtonState.Pressed And Me._draggedItem IsNot Nothing) Then
			' Get the current mouse position
			Dim mousePos As Point = e.GetPosition(Me.ProfileSectionTreeView)
			' Movement beyond the system minimum drag distance on either axis starts the drag.
			If Math.Abs(mousePos.X - Me._dragStartPoint.X) > SystemParameters.MinimumHorizontalDragDistance Or Math.Abs(mousePos.Y - Me._dragStartPoint.Y) > SystemParameters.MinimumVerticalDragDistance Then
				' The mouse moved far enough with the left button pressed.
				' Initiate drag
				Dim dragData = New DataObject()
				dragData.SetData(GetType(IDragDropItem), Me._draggedItem)

				' Get serialized settings as string (in case of a profile section this is a string with some
				' stuff such as the name of the section and its parameter
				Dim dataText As String = Me._draggedItem.SerializeToString()
				' The string copy is the fallback the receiving side uses when the
				' IDragDropItem cannot be read back.
				If Not String.IsNullOrEmpty(dataText) Then dragData.SetData(GetType(String), dataText)

				' DoDragDrop does not return until the item is dropped or the drag is
				' cancelled.
				DragDrop.DoDragDrop(Me.ProfileSectionTreeView, dragData, Me._draggedItem.AllowedEffects)
			End If
		End If
	End Sub

	''' <summary>
	''' Only the nearest FrameworkElement or FrameworkContentElement above the hit is consulted.
	''' Its DataContext is returned if it is an IDragDropItem, otherwise Nothing, without
	''' looking further up. Other visuals are skipped by walking to their visual parent.
	''' </summary>
	Private Function GetDragDropItem(p As Point) As IDragDropItem
		Dim obj As IInputElement = Me.ProfileSectionTreeView.InputHitTest(p)
		If obj Is Nothing Then Return Nothing

		Dim element As FrameworkElement
		Dim contentElement As FrameworkContentElement

		' Recurse through the VisualTree until find the needed data context
		Do
			element = TryCast(obj, FrameworkElement)
			Dim context As Object


			If element Is Nothing Then
				' Maybe it was a text element.
				contentElement = TryCast(obj, FrameworkContentElement)
				If contentElement Is Nothing Then
					obj = VisualTreeHelper.GetParent(TryCast(obj, DependencyObject))
					Continue Do
				End If
				context = contentElement.DataContext
			Else
				context = element.DataContext
			End If

			Return TryCast(context, IDragDropItem)
		Loop While obj IsNot Nothing

		Return Nothing
	End Function

	''' <summary>
	''' Used to chenge the mouse cursor during a drag 
	''' 
	''' </summary>
	''' <param name="sender">The treeview in which the drag occurred</param>
	''' <param name="e">Details about the drag event.</param>
	Private Sub ProfileSectionTreeView_DragEnter(sender As Object, e As DragEventArgs)
		' A drag that carries only the string format is refused here and in DragOver, although
		' Drop accepts it.
		If e.Data.GetDataPresent(GetType(IDragDropItem)) Then

			' Get data (if the type does not correspond, convert text into a new IDragDropItem)
			Dim dragDropItem As IDragDropItem = Nothing
			Try
				dragDropItem = CType(e.Data.GetData(GetType(IDragDropItem)), IDragDropItem)
			Catch comex As COMException
				' In some situations the data in the data object is recognized as
				' another type (when the type is defined externally).
				If e.Data.GetDataPresent(GetType(String)) Then
					' In this case the siginificant data is in string format,
					' and will be added in this order.
					dragDropItem = New SerializedProfileSection(CType(e.Data.GetData(GetType(String)), String))
				End If
			End Try

			If dragDropItem IsNot Nothing Then
				Dim target As IDragDropItem = Me.GetDragDropItem(e.GetPosition(Me.ProfileSectionTreeView))
				If target Is Nothing Then
					e.Effects = DragDropEffects.None
				Else
					Dim containerSectionPresenter = TryCast(target, ProfileSectionPresenter)
					' Unlike DragOver, entering always expands the target section, without
					' asking ShouldExpandOnHover.
					If containerSectionPresenter IsNot Nothing Then containerSectionPresenter.IsExpanded = True
					e.Effects = target.CanDrop(dragDropItem, e.AllowedEffects, e.KeyStates)
				End If
			End If

		Else
			e.Effects = DragDropEffects.None
		End If
		' Marking the preview event handled stops the bubbling DragEnter from reaching other
		' handlers on the route.
		e.Handled = True

	End Sub

	Private Sub ProfileSectionTreeView_DragLeave(sender As Object, e As DragEventArgs)
		' Mouse has just left the treeview during the drag.
		Me._dragStartPoint = Nothing
		' PreviewDragLeave also tunnels here when the pointer leaves a child element inside
		' the tree, so the drag state is cleared on moves between items too. Once DoDragDrop
		' runs, the data object already holds the item.
		Me._draggedItem = Nothing
	End Sub

	Private Sub ProfileSectionTreeView_DragOver(sender As Object, e As DragEventArgs)
		If e.Data.GetDataPresent(GetType(IDragDropItem)) Then
			' Get data (if the type does not correspond, convert text into a new IDragDropItem)
			Dim dragDropItem As IDragDropItem = Nothing
			Try
				dragDropItem = CType(e.Data.GetData(GetType(IDragDropItem)), IDragDropItem)
			Catch comex As COMException
				' In some situations the data in the data object is recognized as
				' another type (when the type is defined externally).
				If e.Data.GetDataPresent(GetType(String)) Then
					' In this case the siginificant data is in string format,
					' and will be added in this order.
					dragDropItem = New SerializedProfileSection(CType(e.Data.GetData(GetType(String)), String))
				End If
			End Try

			If dragDropItem IsNot Nothing Then
				Dim currentPosition As Point = e.GetPosition(Me.ProfileSectionTreeView)
				' This runs on every DragOver, so the scroll step repeats for as long as the
				' pointer stays in a hot zone.
				Me.ScrollTreeViewIfRequired(currentPosition)

				Dim target As IDragDropItem = Me.GetDragDropItem(currentPosition)
				If target Is Nothing Then
					e.Effects = DragDropEffects.None
				Else
					e.Effects = target.CanDrop(dragDropItem, e.AllowedEffects, e.KeyStates)

					' If the target is a section, check the requirement to
					' expand the section when it is hovered.
					If target.ShouldExpandOnHover(dragDropItem) Then
						Dim containerSectionPresenter = TryCast(target, ProfileSectionPresenter)
						If containerSectionPresenter IsNot Nothing Then containerSectionPresenter.IsExpanded = True
					End If

				End If

			Else
				e.Effects = DragDropEffects.None
			End If

		Else
			e.Effects = DragDropEffects.None
		End If
		e.Handled = True
	End Sub

	Private Sub ProfileSectionTreeView_Drop(sender As Object, e As DragEventArgs)
		Dim dragDropItem As IDragDropItem = Nothing


		If e.Data.GetDataPresent(GetType(IDragDropItem)) Then
			Try
				dragDropItem = CType(e.Data.GetData(GetType(IDragDropItem)), IDragDropItem)
			Catch comex As COMException
				' In some situations the data in the data object is recognized as
				' another type (when the type is defined externally).
				Trace.WriteLine(comex.ToString)
			End Try
		End If
		If dragDropItem Is Nothing AndAlso e.Data.GetDataPresent(GetType(String)) Then
			' In this case the siginificant data is in string format,
			' and will be added in this order.
			dragDropItem = New SerializedProfileSection(CType(e.Data.GetData(GetType(String)), String))
		End If

		If dragDropItem IsNot Nothing Then
			Dim dropTarget As IDragDropItem = Me.GetDragDropItem(e.GetPosition(Me.ProfileSectionTreeView))
			If dropTarget IsNot Nothing Then
				dropTarget.Drop(dragDropItem, e.AllowedEffects, e.KeyStates)
			End If
		Else
			e.Effects = DragDropEffects.None
		End If
		e.Handled = True
	End Sub

	''' <summary>
	''' Scrolls the treeview when the mouse is dragged near its top or bottom edge
	''' </summary>
	''' <param name="dragPosition">Position on which the mouse was left during some drag phase.</param>
	Private Sub ScrollTreeViewIfRequired(dragPosition As Point)
		If ProfileSectionTreeView Is Nothing Then Return

		Dim viewer As ScrollViewer = Me.FindScrollViewer(Me.ProfileSectionTreeView)
		If viewer Is Nothing Then Return

		Dim treeHeight As Double = ProfileSectionTreeView.ActualHeight
		Dim y As Double = dragPosition.Y
		Dim deltaChange As Double = 0

		' Top hot zone:
		If y >= 0 AndAlso y < AutoScrollEdgeThreshold Then
			' Closer to the top => stronger scroll up (negative offset)
			Dim intensity As Double = 1.0 - (y / AutoScrollEdgeThreshold)
			' With the 50 px zone and 15 px step, y = 10 gives intensity 0.8 and a 12 px step
			' up. y = 0 gives the full 15 px, and y = 50 is outside the zone.
			deltaChange = -AutoScrollSpeed * intensity
		ElseIf y > treeHeight - AutoScrollEdgeThreshold AndAlso y <= treeHeight Then
			' Closer to the bottom => stronger scroll down (positive offset)
			Dim distanceFromBottom As Double = treeHeight - y
			' With a 400 px tall tree, y = 390 is 10 px from the bottom, giving intensity 0.8
			' and a 12 px step down. When the tree is under 100 px tall the zones overlap and
			' the top zone wins.
			Dim intensity As Double = 1.0 - (distanceFromBottom / AutoScrollEdgeThreshold)
			deltaChange = +AutoScrollSpeed * intensity
		End If

		' If we are inside one of the threshold edges, scroll.
		If deltaChange <> 0 Then
			' Positions outside 0 to treeHeight give no scroll, so the pointer must be inside
			' the tree.
			Dim newOffset As Double = (viewer.VerticalOffset + deltaChange)
			viewer.ScrollToVerticalOffset(newOffset)
		End If

	End Sub

	''' <summary>
	''' Searches the visual tree below the given element for the first ScrollViewer
	''' </summary>
	''' <param name="parent">Element from which the search starts.</param>
	''' <returns>The ScrollViewer found, or <c>Nothing</c>.</returns>
	Private Function FindScrollViewer(parent As DependencyObject) As ScrollViewer
		If parent Is Nothing Then Return Nothing

		' Depth-first: the first child's whole subtree is searched before the next child. This
		' returns Nothing until the TreeView's template has been applied.
		For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
			Dim child As DependencyObject = VisualTreeHelper.GetChild(parent, i)
			Dim viewer As ScrollViewer = TryCast(child, ScrollViewer)
			If viewer IsNot Nothing Then Return viewer

			viewer = FindScrollViewer(child)
			If viewer IsNot Nothing Then Return viewer
		Next

		Return Nothing
	End Function

	Private Sub Tabs_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
		' _tabsLoaded ignores selection changes raised while Tabs_Loaded rebuilds the items.
		' The Source test ignores SelectionChanged events bubbling up from selectors nested
		' inside the tabs.
		If _tabsLoaded AndAlso e.Source Is Me.Tabs AndAlso e.AddedItems.Count <> 0 Then
			Dim modePresenter = TryCast(Me.DataContext, ProfileEditorModePresenter)

			DirectCast(Me.TreeViewContainerGrid.Parent, ContentControl).Content = Nothing
			DirectCast(e.AddedItems(0), TabItem).Content = Me.TreeViewContainerGrid

			modePresenter.SelectedTab = Me.Tabs.SelectedIndex
			Me.ProfileSectionTreeView.DataContext = modePresenter
			e.Handled = True
		End If
	End Sub

	''' <summary>
	''' Used to delete selected section with del key
	''' 
	''' </summary>
	''' <param name="sender">The treeview in which the key was pressed</param>
	''' <param name="e">Details about the key event.</param>
	Private Sub ProfileSectionTreeView_PreviewKeyDown(sender As Object, e As KeyEventArgs)

		Select Case e.Key
			Case Key.Delete
				Dim modePresenter As ProfileEditorModePresenter = TryCast(Me.DataContext, ProfileEditorModePresenter)
				Dim sectionPresenter As ProfileSectionPresenter = modePresenter.SelectedProfileSection

				' No delete actions on standard sections
				If sectionPresenter Is Nothing OrElse sectionPresenter.Section.IsBuiltinSection Then Exit Select
				modePresenter.DeleteSection(sectionPresenter, True)
				e.Handled = True
		End Select

	End Sub

	''' <summary>
	''' Used to handled doouble click of treeview item
	''' </summary>
	''' <param name="sender">The treeview in which the double click occurred</param>
	''' <param name="e">Details about the mouse event.</param>
	Private Sub ProfileSectionTreeView_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
		Dim item As DependencyObject = TryCast(Me.ProfileSectionTreeView.InputHitTest(e.GetPosition(Me.ProfileSectionTreeView)), DependencyObject)
		If item IsNot Nothing Then

			'Find the TreeViewItem in the ancestor chain
			While item IsNot Nothing AndAlso item.[GetType]() IsNot GetType(System.Windows.Controls.TreeViewItem)
				item = VisualTreeHelper.GetParent(item)
			End While

			If item IsNot Nothing Then
				Dim modePresenter As ProfileEditorModePresenter = DirectCast(Me.Presenter, ProfileEditorModePresenter)
				Dim clickedItem As TreeViewItem = TryCast(item, TreeViewItem)
				Dim sectionPresenter As ProfileSectionPresenter = DirectCast(clickedItem.DataContext, ProfileSectionPresenter)

				' When OnDoubleClick returns True the event is marked handled, so it goes no
				' further down the route.
				If sectionPresenter.OnDoubleClick Then
					e.Handled = True
				End If

			End If

		End If
	End Sub


	''' <summary>
	''' Used to add the list of tabs to the tab control
	''' </summary>
	''' <param name="e">The TabControl raising the event</param>
	Private Sub Tabs_Loaded(sender As Object, e As RoutedEventArgs)
		Dim modePresenter = TryCast(Me.DataContext, ProfileEditorModePresenter)
		Dim tabsControl As TabControl = CType(e.Source, TabControl)
		' This removes the TabItem declared in XAML. The grid stays its content until it is
		' moved at the end of this method.
		tabsControl.Items.Clear()

		If modePresenter.Tabs IsNot Nothing Then
			For Each dataTab As ProfileEditorTab In modePresenter.Tabs

				Dim newTab As New TabItem
				newTab.DataContext = dataTab
				newTab.AllowDrop = True

				' Used to drop items from the toolbox on the tab displayed in the result treeview
				' It also allows to drop stuff dragged in the treeview when it is not visible.
				' In the result tree root tabs show depending upon the settings, and
				' the user expects that the section is added in the proper tab by dropping
				' on the tab also when such tab is not visible.
				newTab.AddHandler(UIElement.PreviewDragEnterEvent, New DragEventHandler(AddressOf Me.Tab_DragEnter))

				' Create the link object with a name, tool tip, and icon
				Dim itemPanel As New StackPanel
				itemPanel.Orientation = Orientation.Horizontal

				Dim link As New TextBlock
				' The header text also gets the handler, so dragging over the header text
				' moves the tree as well as dragging over the tab itself.
				link.AddHandler(UIElement.PreviewDragEnterEvent, New DragEventHandler(AddressOf Me.Tab_DragEnter))
				link.Text = dataTab.Header
				link.ToolTip = dataTab.ToolTip
				link.Margin = New Thickness(4, 0, 4, 0)
				link.Visibility = Visibility.Visible
				Me._tabHeaderTextboxes.Add(link)

				link.AllowDrop = True
				Dim tabIcon As New SolbeLia.Wpf.ProfileEditor.Icons.Icon
				tabIcon.Height = 18
				' For example, a tab named "Result" uses the icon "ResultTab".
				tabIcon.IconName = $"{dataTab.Name}Tab"
				itemPanel.Children.Add(tabIcon)
				itemPanel.Children.Add(link)

				newTab.Header = itemPanel
				tabsControl.Items.Add(newTab)
			Next

			' Set currently selected tab
			' Move content into first displayed tab 
			Dim selectedIndex As Integer = modePresenter.SelectedTab
			Dim tabCount As Integer = tabsControl.Items.Count

			' An out-of-range SelectedTab selects no tab and leaves the grid in the removed
			' XAML tab, yet _tabsLoaded is still set below.
			If selectedIndex >= 0 And selectedIndex < tabCount Then
				tabsControl.SelectedIndex = selectedIndex
				DirectCast(Me.TreeViewContainerGrid.Parent, ContentControl).Content = Nothing
				DirectCast(Me.Tabs.Items(selectedIndex), TabItem).Content = Me.TreeViewContainerGrid
				Me.TreeViewContainerGrid.DataContext = modePresenter
			End If

			' When the presenter has no tabs this is never set, and Tabs_SelectionChanged then
			' ignores every selection change.
			Me._tabsLoaded = True

		End If
	End Sub


	''' <summary>
	''' Loaded can be raised again each time the control re-enters the visual tree, so the width
	''' is reset from the settings each time.
	''' </summary>
	Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
		Dim modePresenter As ProfileEditorModePresenter = TryCast(Me.DataContext, ProfileEditorModePresenter)

		' Populate the column for the profile section tree with the current settings
		If modePresenter IsNot Nothing Then
			Dim settings As SolbeLia.ProfileEditor.RegistrySettings = modePresenter.Mode.Application.Settings
			Dim profileExplorerWidth As Double = settings.ProfileExplorerWidth
			' A GridLength built from a number is in pixels, so the column gets a fixed width
			' instead of the default star sizing.
			Me.ProfileTreeColumn.Width = New GridLength(profileExplorerWidth)
		End If

	End Sub

	''' <summary>
	''' At the end of drag reflect value in settings.
	''' </summary>
	Private Sub GridSplitter_DragCompleted(sender As Object, e As DragCompletedEventArgs)
		Dim modePresenter As ProfileEditorModePresenter = TryCast(Me.DataContext, ProfileEditorModePresenter)

		' Do not link to settings after presenter Is disposed.
		If modePresenter IsNot Nothing AndAlso Not modePresenter.IsDisposed Then
			Dim settings As SolbeLia.ProfileEditor.RegistrySettings = DirectCast(modePresenter.Mode.Application.Settings, SolbeLia.ProfileEditor.RegistrySettings)
			' Width.Value is saved without checking GridUnitType, and it is read back as
			' pixels at load.
			settings.ProfileExplorerWidth = Me.ProfileTreeColumn.Width.Value
		End If

	End Sub


	Private Sub Tab_DragEnter(sender As Object, e As DragEventArgs)
		Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
		If element Is Nothing Then Return

		' CType throws if the DataContext is any type other than ProfileEditorTab; Nothing
		' returns early.
		Dim tab As ProfileEditorTab = CType(element.DataContext, ProfileEditorTab)
		If tab Is Nothing Then Return

		Dim container As FrameworkElement = element
		' Walks up the visual tree to the TabItem that hosts the sender, which is either the
		' tab itself or its header text.
		While Not (container Is Nothing Or TypeOf container Is TabItem)
			container = TryCast(VisualTreeHelper.GetParent(container), FrameworkElement)
		End While
		If container Is Nothing Then Return

		' Move the content into the tab being dragged over.
		Dim modePresenter As ProfileEditorModePresenter = TryCast(Me.DataContext, ProfileEditorModePresenter)
		Dim oldTabItem As ContentControl = CType(Me.TreeViewContainerGrid.Parent, ContentControl)
		If oldTabItem Is Nothing Then Return
		oldTabItem.Content = Nothing
		Dim newTabItem As TabItem = DirectCast(container, TabItem)
		' Only the content moves and the presenter's SelectedTab changes; Tabs.SelectedIndex
		' is not set here.
		newTabItem.Content = Me.TreeViewContainerGrid

		' Remember the newly selected tab
		modePresenter.SelectedTab = Me.Tabs.Items.IndexOf(newTabItem)

	End Sub

#Region "Fields used for the tabs"
	''' <summary>
	''' Used to verify if the tabs where already configured.
	''' </summary>
	Private _tabsLoaded As Boolean = False

	' Header text blocks of the tabs.
	Private _tabHeaderTextboxes As List(Of UIElement) = New List(Of UIElement)

#End Region

End Class
