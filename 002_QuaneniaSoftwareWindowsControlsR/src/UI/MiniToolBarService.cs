/*
 * Shows one mini toolbar at a time in its own popup and fades or hides it as the pointer moves
 * away. A single shared instance holds a weak reference to that popup, so each handler first
 * checks that the popup is still alive. Show opens the toolbar above a point, and
 * DetachFromContextMenu moves a toolbar that a context menu hosts into such a popup. After either
 * one, the Process* handlers and NotifyMouseMove drive UpdateOpacity or HideCore, and Hide closes
 * the popup.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Controls.Primitives;
using System.Windows.Interop;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.UI {
	/// <summary>
	/// A static service that manages showing the mini toolbar when needed.
	/// </summary>
	public partial class MiniToolBarService {

		// Fields
		private const double mouseLocationOffset = 44; // 44
		private const double offset = 44; // 44
		/// <summary>
		/// Half the height of the placement rectangle built in ShowCore.
		/// </summary>
		private const double pseudoOpacityDelta = 11;
		private const double pseudoOpacityOffset = 176; // 176
		/// <summary>
		/// Weak, so the service does not keep a closed popup alive; a collected popup is treated as
		/// if no toolbar is shown.
		/// </summary>
		private WeakReference popupReference;
		/// <summary>
		/// When true, UpdateOpacity uses the wider fade and hide distances; GetClientDistance sets
		/// it once the pointer has been inside the toolbar.
		/// </summary>
		private bool quickDismissed;
		/// <summary>
		/// Baseline subtracted from each measured distance, so only movement beyond it counts
		/// toward fading.
		/// </summary>
		private double quickDismissedInitialClientDistance;
		private static MiniToolBarService serviceInstance;

		// Methods
		private double GetClientDistance(MiniToolBar toolBar, Point point) {
			#region Variable Declarations
			Rect bounds;
			double horizontalDistance;
			double verticalDistance;
			bool isLeft;
			bool isRight;
			#endregion

			bounds = new Rect(new Point(0, 0), toolBar.RenderSize);
			horizontalDistance = 0;
			verticalDistance = 0;
			if (bounds.Contains(point)) {
				this.quickDismissed = true;
				this.quickDismissedInitialClientDistance = 0;
			}
			else {
				isLeft = point.X < bounds.Left;
				isRight = point.X >= bounds.Right;
				if (isLeft)
					horizontalDistance = bounds.Left - point.X;
				else if (isRight)
					horizontalDistance = point.X - bounds.Right;
				if (point.Y < bounds.Top)
					verticalDistance = bounds.Top - point.Y;
				else if (point.Y >= bounds.Bottom)
					verticalDistance = point.Y - bounds.Bottom;
			}
			return Math.Max(horizontalDistance, verticalDistance);
		}

		private void HideCore() {
			#region Variable Declarations
			Popup popup;
			#endregion

			if (this.popupReference != null) {
				if (this.popupReference.IsAlive) {
					popup = (Popup)this.popupReference.Target;
					popup.IsOpen = false;
					((ContentControl)popup.Child).Content = null;
					this.popupReference = null;
					this.quickDismissed = false;
					this.quickDismissedInitialClientDistance = 0;
				}
				else
					this.popupReference = null;
			}
		}

		/// <summary>
		/// Walks up from the element, returning true when it or an ancestor is a MiniToolBar. With
		/// checkPopups, an element whose visual root is a ToolTipWindow is traced on through that
		/// window's parent Popup, so tooltips opened from the toolbar count as part of it.
		/// </summary>
		internal static bool IsMiniToolBarElement(DependencyObject element, bool checkPopups) {
			#region Variable Declarations
			DependencyObject root;
			#endregion

			while (element != null) {
				if (VisualTreeHelperExtended.GetCurrentOrAncestor(element, typeof(MiniToolBar)) != null)
					return true;
				if (!checkPopups)
					return false;
				root = VisualTreeHelperExtended.GetRoot(element);
				if ((root == null) || (root.GetType().Name != "ToolTipWindow"))
					return false;
				element = ((FrameworkElement)root).Parent as Popup;
			}
			return false;
		}

		/// <summary>
		/// Sets the current pointer distance as the baseline and makes the toolbar fully opaque, so
		/// fading starts only once the pointer moves farther away.
		/// </summary>
		internal void CaptureInitialClientDistance() {
			#region Variable Declarations
			Popup popup;
			MiniToolBar toolBar;
			#endregion

			if ((this.popupReference != null) && (this.popupReference.IsAlive)) {
				popup = (Popup)this.popupReference.Target;
				toolBar = (QuaneniaSoftware.Windows.Controls.Ribbon.Controls.MiniToolBar)((ContentControl)popup.Child).Content;
				this.quickDismissedInitialClientDistance = this.GetClientDistance(toolBar, Mouse.GetPosition(toolBar));
				toolBar.Opacity = 1;
			}
		}

		internal void ProcessKeyDown(KeyEventArgs e) {
			#region Variable Declarations
			MiniToolBar toolBar;
			Popup popup;
			#endregion

			if ((!e.Handled) && (this.popupReference != null)) {
				if (this.popupReference.IsAlive) {
					popup = (Popup)this.popupReference.Target;
					toolBar = (QuaneniaSoftware.Windows.Controls.Ribbon.Controls.MiniToolBar)((ContentControl)popup.Child).Content;
					// Escape hides only when no other popup is topmost. Escape with such a popup,
					// and every other key, hides only if keyboard focus is outside the toolbar.
					if ((e.Key == Key.Escape) && (PopupControlService.Current.TopmostPopupAnchor == null)) {
						this.HideCore();
						e.Handled = true;
					} else if (!toolBar.IsKeyboardFocusWithin)
						this.HideCore();
				}
			}
		}

		internal void ProcessMouseDown(MouseButtonEventArgs e) {
			if ((!e.Handled) && (this.popupReference != null)) {
				// The event is not marked handled, so the click still reaches its target after the
				// toolbar closes.
				if ((this.popupReference.IsAlive) && (!IsMiniToolBarElement(Mouse.DirectlyOver as DependencyObject, true)))
					this.HideCore();
			}
		}

		internal void ProcessMouseMove(MouseEventArgs e) {
			#region Variable Declarations
			Popup popup;
			MiniToolBar toolBar;
			#endregion

			if ((!e.Handled) && (this.popupReference != null) && (this.popupReference.IsAlive)) {
				popup = (Popup)this.popupReference.Target;
				toolBar = (QuaneniaSoftware.Windows.Controls.Ribbon.Controls.MiniToolBar)((ContentControl)popup.Child).Content;
				// The position is taken relative to the toolbar, matching the bounds
				// GetClientDistance uses.
				this.UpdateOpacity(toolBar, e.GetPosition(toolBar));
			}
		}

		internal void UpdateOpacity(MiniToolBar toolBar, Point point) {
			#region Variable Declarations
			double fadeDistance;
			double hideDistance;
			#endregion

			// The thresholds are chosen before GetClientDistance can switch to quick-dismiss mode,
			// so a switch during this call takes effect on the next call.
			if (this.quickDismissed) {
				fadeDistance = 44;
				hideDistance = 176;
			}
			else {
				fadeDistance = 11;
				hideDistance = 44;
			}
			double distance = Math.Max(0, this.GetClientDistance(toolBar, point) - this.quickDismissedInitialClientDistance);
			if ((distance > 0) && (!toolBar.IsKeyboardFocusWithin)) {
				if (distance > hideDistance)
					this.HideCore();
				else if (distance > fadeDistance)
					toolBar.Opacity = 0;
				else
					toolBar.Opacity = toolBar.InitialOpacity + ((fadeDistance - distance) / fadeDistance) * (1 - toolBar.InitialOpacity);
			}
			else if (toolBar.Opacity != 1)
				toolBar.Opacity = 1;
		}

		internal void ProcessMouseWheel(MouseWheelEventArgs e) {
			if ((!e.Handled) && (this.popupReference != null)) {
				if (this.popupReference.IsAlive) {
					this.HideCore();
					// Any wheel input closes the toolbar and is consumed.
					e.Handled = true;
				}
			}
		}

		private void ShowCore(MiniToolBar toolBar, UIElement placementTarget, Point clientLocation) {
			#region Variable Declarations
			Popup popup = null;
			#endregion

			// Ensure the popup is closed
			Hide();

			// Popups are not supported when the application is hosted in a browser.
			if (BrowserInteropHelper.IsBrowserHosted)
				throw new NotSupportedException();

			popup = new Popup();
			popup.AllowsTransparency = true;
			popup.Placement = PlacementMode.Top;
			popup.PlacementTarget = placementTarget;
			// A zero-width rectangle spanning from 11 above to 11 below the client location. With
			// Top placement the popup's bottom edge sits at clientLocation.Y - 11.
			popup.PlacementRectangle = new Rect(clientLocation.X, clientLocation.Y - pseudoOpacityDelta, 0, pseudoOpacityDelta * 2);
			ContentControl container = new ContentControl();
			container.Content = toolBar;
			popup.Child = container;
			this.popupReference = new WeakReference(popup);
			// Starts in the normal mode with narrower thresholds and no baseline.
			this.quickDismissed = false;
			this.quickDismissedInitialClientDistance = 0;

			toolBar.Opacity = toolBar.InitialOpacity;
			popup.IsOpen = true;
		}

		internal static void ProcessContextMenuOpened(QuaneniaSoftware.Windows.Controls.Ribbon.Controls.ContextMenu contextMenu) {
			#region Variable Declarations
			bool isKeyboardOpened = false;
			#endregion

			// Hide any present mini tool bar
			Hide();

			MiniToolBar toolBar = contextMenu.MiniToolBar;
			if ((toolBar == null) || (BrowserInteropHelper.IsBrowserHosted))
				return;

			// Treated as opened from the keyboard when Shift+F10 is held or the current call stack
			// contains a frame named InitializeFromKeyboard; then no toolbar is shown, and the
			// menu's offset and toolbar content are cleared.
			isKeyboardOpened = ((Keyboard.Modifiers == ModifierKeys.Shift) && (Keyboard.IsKeyDown(Key.F10)))
				|| (Environment.StackTrace.Contains("InitializeFromKeyboard"));
			if (isKeyboardOpened) {
				contextMenu.VerticalOffset = 0;
				if (contextMenu.AdditionalContent is MiniToolBar)
					contextMenu.AdditionalContent = null;
				return;
			}

			Border spacer = new Border();
			spacer.Background = Brushes.Transparent;
			spacer.Width = toolBar.RenderSize.Width;
			spacer.Height = toolBar.RenderSize.Height;
			contextMenu.AdditionalContent = spacer;

			// Adds the menu's current vertical offset to the pointer's Y before comparing it with
			// half the menu's height.
			bool isMouseInUpperHalf = ((Mouse.PrimaryDevice.GetPosition(contextMenu).Y + contextMenu.VerticalOffset) < ((contextMenu.ActualHeight) / 2));
			// NaN restores automatic sizing, so the layout measures the toolbar's natural size.
			toolBar.Width = double.NaN;
			toolBar.Height = double.NaN;
			toolBar.Opacity = 1;
			contextMenu.AdditionalContent = toolBar;
			contextMenu.IsAdditionalContentBelow = !isMouseInUpperHalf;
			// Forces layout so RenderSize holds the toolbar's new height before the offset is
			// computed.
			toolBar.UpdateLayout();

			// Moves the menu away from the toolbar's side by its height plus 10. For example, a
			// 30-high toolbar above the pointer gives -40.
			contextMenu.VerticalOffset = (isMouseInUpperHalf ? -1 : 1) * (toolBar.RenderSize.Height + 10);
		}

		/// <summary>
		/// Moves the toolbar from the context menu into its own popup at the same screen position,
		/// in quick-dismiss mode, and then closes the menu.
		/// </summary>
		internal void DetachFromContextMenu(QuaneniaSoftware.Windows.Controls.Ribbon.Controls.ContextMenu contextMenu) {
			#region Variable Declarations
			MiniToolBar toolBar = contextMenu.MiniToolBar;
			#endregion

			if (toolBar == null)
				return;

			// Show the mini tool bar in its own popup
			Point screenLocation = toolBar.PointToScreen(new Point(0, 0));
			Size size = toolBar.RenderSize;
			Border placeholder = new Border();
			placeholder.IsHitTestVisible = false;
			placeholder.Width = size.Width;
			placeholder.Height = size.Height;
			// A non-hit-testable, same-sized border painted with the toolbar's image replaces it
			// in the menu. This frees the toolbar from its menu parent before it becomes the popup
			// container's content.
			placeholder.Background = new VisualBrush(toolBar);
			contextMenu.AdditionalContent = placeholder;
			Popup popup = new Popup();
			popup.AllowsTransparency = true;
			// AbsolutePoint with the screen point from PointToScreen keeps the toolbar where it
			// appeared inside the menu.
			popup.Placement = PlacementMode.AbsolutePoint;
			popup.PlacementTarget = contextMenu.PlacementTarget;
			popup.PlacementRectangle = new Rect(screenLocation, new Size(0, 0));
			ContentControl container = new ContentControl();
			container.Content = toolBar;
			popup.Child = container;
			this.popupReference = new WeakReference(popup);
			this.quickDismissed = true;
			this.quickDismissedInitialClientDistance = 0;

			popup.IsOpen = true;

			// Hide our context menu
			contextMenu.IsOpen = false;
			contextMenu.IsHitTestVisible = true;
		}

		/// <summary>
		/// Gets the mini toolbar that's currently active.
		/// </summary>
		/// <value>The mini toolbar that's currently active.</value>
		public static MiniToolBar ActiveMiniToolBar {
			get {
				#region Variable Declarations
				Popup popup;
				#endregion

				MiniToolBarService service = Current;
				if ((service.popupReference != null) && (service.popupReference.IsAlive)) {
					popup = (Popup)service.popupReference.Target;
					ContentControl container = popup.Child as ContentControl;
					// Uses as-casts, so an unexpected popup child yields null rather than an
					// exception.
					return (container != null) ? container.Content as MiniToolBar : null;
				}
				return null;
			}
		}

		/// <summary>
		/// Gets the current <see cref="QuaneniaSoftware.Windows.Controls.Ribbon.UI.MiniToolBarService"/> service instance.
		/// </summary>
		/// <value>The current <see cref="QuaneniaSoftware.Windows.Controls.Ribbon.UI.MiniToolBarService"/> service instance.</value>
		internal static MiniToolBarService Current {
			get {
				// Created on first access and reused for the lifetime of the application domain.
				if (serviceInstance == null)
					serviceInstance = new MiniToolBarService();

				return serviceInstance;
			}
		}

		/// <summary>
		/// Hides the active mini toolbar.
		/// </summary>
		public static void Hide() {
			Current.HideCore();
		}

		/// <summary>
		/// Notifies the service of a new mouse position.
		/// </summary>
		/// <param name="point">The new mouse position in the control's client coordinates.</param>
		public static void NotifyMouseMove(Point point) {
			#region Variable Declarations
			Popup popup;
			#endregion

			if ((Current.popupReference != null) && (Current.popupReference.IsAlive)) {
				popup = (Popup)Current.popupReference.Target;
				MiniToolBar toolBar = (QuaneniaSoftware.Windows.Controls.Ribbon.Controls.MiniToolBar)((ContentControl)popup.Child).Content;
				// The point is compared with the toolbar's bounds at origin (0, 0), so it must be
				// relative to the toolbar's top-left corner.
				Current.UpdateOpacity(toolBar, point);
			}
		}

		/// <summary>
		/// Shows a mini toolbar above the specified placement target.
		/// </summary>
		/// <param name="toolBar">The <see cref="T:QuaneniaSoftware.Windows.Controls.Ribbon.Controls.MiniToolBar"/> to show.</param>
		/// <param name="placementTarget">The placement target for the mini toolbar popup.</param>
		/// <param name="clientLocation">The client location to use for placing the mini toolbar.</param>
		public static void Show(MiniToolBar toolBar, UIElement placementTarget, Point clientLocation) {
			// Any open toolbar is hidden first, so at most one popup is tracked at a time.
			Current.ShowCore(toolBar, placementTarget, clientLocation);
		}

	}

}
