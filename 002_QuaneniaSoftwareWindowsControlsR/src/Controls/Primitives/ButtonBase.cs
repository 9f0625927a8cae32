using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	/// <summary>
	/// Represents a base control which can execute a command.
	/// </summary>
	public abstract class ButtonBase : ControlBase {
		[Flags]
		private enum ButtonBaseFlags {
			CanExecute = 0x1,
			IsClicking = 0x2,
		}
		private class ButtonBaseFlagWrapper {
			private ButtonBaseFlags value_;

			public ButtonBaseFlagWrapper() {
			}
			public ButtonBaseFlagWrapper(ButtonBaseFlags values) {
				this.value_ = values;
			}
			internal bool CheckFlag(ButtonBaseFlags flag) {
				return ((this.value_ & flag) == flag);
			}
			internal void SetFlag(ButtonBaseFlags flag, bool value) {
				if (value) {
					this.value_ |= flag;
				} else {
					this.value_ = (this.value_ & ~flag);
				}
			}
		}
		private ButtonBaseFlagWrapper flags_ = new ButtonBaseFlagWrapper(ButtonBaseFlags.CanExecute);

		/// <summary>
		/// Occurs when the control is checked.
		/// </summary>
		[Description("Occurs when the control is checked.")]
		public event RoutedEventHandler Checked {
			add { this.AddHandler(ButtonBase.CheckedEvent, value); }
			remove { this.RemoveHandler(ButtonBase.CheckedEvent, value); }
		}
		/// <summary>
		/// Occurs when the checked state of the control is indeterminate.
		/// </summary>
		[Description("Occurs when the checked state of the control is indeterminate.")]
		public event RoutedEventHandler Indeterminate {
			add { this.AddHandler(ButtonBase.IndeterminateEvent, value); }
			remove { this.RemoveHandler(ButtonBase.IndeterminateEvent, value); }
		}
		/// <summary>
		/// Occurs when the control is unchecked.
		/// </summary>
		[Description("Occurs when the control is unchecked.")]
		public event RoutedEventHandler Unchecked {
			add { this.AddHandler(ButtonBase.UncheckedEvent, value); }
			remove { this.RemoveHandler(ButtonBase.UncheckedEvent, value); }
		}

		/// <summary>
		/// Identifies the <see cref="ButtonBase.Checked"/> routed event.
		/// </summary>
		public static readonly RoutedEvent CheckedEvent;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.Indeterminate"/> routed event.
		/// </summary>
		public static readonly RoutedEvent IndeterminateEvent;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.Unchecked"/> routed event.
		/// </summary>
		public static readonly RoutedEvent UncheckedEvent;

		// Dependency property keys
		private static readonly DependencyPropertyKey IsPressedPropertyKey;

		/// <summary>
		/// Identifies the <see cref="ButtonBase.ClickMode"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ClickModeProperty;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.HasPopup"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty HasPopupProperty;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.ImageSourceSmallSize"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ImageSourceSmallSizeProperty;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.InputGestureText"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty InputGestureTextProperty;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.IsChecked"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsCheckedProperty;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.IsPressed"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsPressedProperty;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.MenuItemDescription"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty MenuItemDescriptionProperty;
		/// <summary>
		/// Identifies the <see cref="ButtonBase.StaysOpenOnClick"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty StaysOpenOnClickProperty;

		/// <summary>
		/// Initializes the <see cref="ButtonBase"/> class.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static ButtonBase() {
			// Init routed events
			CheckedEvent = EventManager.RegisterRoutedEvent("Checked", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(ButtonBase));
			IndeterminateEvent = EventManager.RegisterRoutedEvent("Indeterminate", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(ButtonBase));
			UncheckedEvent = EventManager.RegisterRoutedEvent("Unchecked", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(ButtonBase));

			// Init dependency property keys
			IsPressedPropertyKey = DependencyProperty.RegisterReadOnly("IsPressed", typeof(bool), typeof(ButtonBase), new FrameworkPropertyMetadata(false));

			// Init dependency properties
			ButtonBase.ClickModeProperty = DependencyProperty.Register("ClickMode", typeof(ClickMode), typeof(ButtonBase), new FrameworkPropertyMetadata(ClickMode.Release));
			ButtonBase.HasPopupProperty = PopupControlService.HasPopupProperty.AddOwner(typeof(ButtonBase), new FrameworkPropertyMetadata(false));
			ButtonBase.ImageSourceSmallSizeProperty = DependencyProperty.Register("ImageSourceSmallSize", typeof(Size), typeof(ButtonBase), new FrameworkPropertyMetadata(new Size(16, 16)));
			ButtonBase.InputGestureTextProperty = DependencyProperty.Register("InputGestureText", typeof(string), typeof(ButtonBase), new FrameworkPropertyMetadata(null, null, ButtonBase.CoerceInputGestureText));
			ButtonBase.IsCheckedProperty = DependencyProperty.Register("IsChecked", typeof(Boolean?), typeof(ButtonBase), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault | FrameworkPropertyMetadataOptions.AffectsRender, ButtonBase.OnIsChecked));
			ButtonBase.IsPressedProperty = ButtonBase.IsPressedPropertyKey.DependencyProperty;
			ButtonBase.MenuItemDescriptionProperty = RibbonControlService.MenuItemDescriptionProperty.AddOwner(typeof(ButtonBase), new FrameworkPropertyMetadata(null));
			ButtonBase.StaysOpenOnClickProperty = PopupControlService.StaysOpenOnClickProperty.AddOwner(typeof(ButtonBase), new FrameworkPropertyMetadata(false));

			// Override metadata
			KeyboardNavigation.AcceptsReturnProperty.OverrideMetadata(typeof(ButtonBase), new FrameworkPropertyMetadata(true));
			KeyTipService.CustomKeyTipPlacementCallbackProperty.OverrideMetadata(typeof(ButtonBase), new FrameworkPropertyMetadata(new CustomKeyTipPlacementCallback(ButtonBase.CustomKeyTipPlacementCallback)));
		}

		/// <summary>
		/// Gets or sets whether the command can execute.
		/// </summary>
		internal bool CanExecute {
			get { return this.flags_.CheckFlag(ButtonBaseFlags.CanExecute); }
			set {
				if (this.flags_.CheckFlag(ButtonBaseFlags.CanExecute) != value) {
					this.flags_.SetFlag(ButtonBaseFlags.CanExecute, value);
					this.CoerceValue(UIElement.IsEnabledProperty);
				}
			}
		}
		/// <summary>
		/// Called when an input gesture text should be coerced.
		/// </summary>
		/// <param name="d">The object on which the dependency property resides.</param>
		/// <param name="baseValue">If <paramref name="d" /> is a <see cref="DependencyObject" />, a value that represents what the property value would be without coercion.</param>
		/// <returns>The new coerced input gesture text.</returns>
		private static object CoerceInputGestureText(DependencyObject d, object baseValue) {
			// Only coerce with command field if the InputGestureText property isn't locally set
			ButtonBase s = (ButtonBase)d;
			string baseString = baseValue as string;
			ValueSource source = DependencyPropertyHelper.GetValueSource(d, ButtonBase.InputGestureTextProperty);
			if ((String.IsNullOrEmpty(baseString)) && (source.BaseValueSource == BaseValueSource.Default)) {
				RoutedCommand command = s.Command as RoutedCommand;
				if (command != null) {
					InputGestureCollection gestures = command.InputGestures;
					if (gestures != null) {
						for (int index = 0; index < gestures.Count; index++) {
							KeyGesture gesture = gestures[index] as KeyGesture;
							if (gesture != null)
								return gesture.GetDisplayStringForCulture(CultureInfo.CurrentCulture);
						}
					}
				}
			}
			return (baseValue != null ? baseValue : String.Empty);
		}
		/// <summary>
		/// Calculates the key tip placement relative to the specified element.
		/// </summary>
		/// <param name="tipSize">The size of the key tip.</param>
		/// <param name="placementTarget">The element the key tip is positioned relative to.</param>
		/// <param name="point">The default offset of the key tip from the placement target.</param>
		/// <returns>A structure that specifies the position of the key tip, relative to the specified placement target element.</returns>
		private static Point CustomKeyTipPlacementCallback(Size tipSize, UIElement placementTarget, Point point) {
			ButtonBase button = (ButtonBase)placementTarget;
			Point result = point;
			switch (button.Context) {
				case ControlContext.RibbonTabGroupStackPanelItem:
				case ControlContext.RibbonTabGroupRowPanelItem:
					if (button.VariantSize < VariantSize.Collapsed)
						result.X = 10d;
					break;
				case ControlContext.ApplicationMenuFooterButton:
					result.Y = Math.Round(button.RenderSize.Height - tipSize.Height + 3);
					break;
				case ControlContext.MenuItem:
					if (button.VariantSize == VariantSize.Large) {
						result.X = 20d;
						result.Y = Math.Round(button.RenderSize.Height - tipSize.Height - 6);
					} else {
						result.X = 13d;
						result.Y = Math.Round(button.RenderSize.Height - tipSize.Height);
					}
					break;
			}
			return result;
		}
		/// <summary>
		/// Processes a hover click when the mouse enters or leaves the control.
		/// </summary>
		/// <returns><c>true</c> if the control uses hover click mode; otherwise, <c>false</c>.</returns>
		private bool HandleClickFromMouseDownOrKeyboardRelease() {
			switch (this.ClickMode) {
				case System.Windows.Controls.ClickMode.Hover:
					if (IsMouseOver) {
						this.IsPressed = true;
						this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Mouse));
					} else {
						this.IsPressed = false;
					}
					return true;
				default:
					return false;
			}
		}
		/// <summary>
		/// Gets a value indicating whether the specified element is the focus scope root.
		/// </summary>
		/// <param name="element">The element to check.</param>
		/// <returns>
		/// <c>true</c> if the element is the focus scope root; otherwise, <c>false</c>.
		/// </returns>
		internal static bool IsFocusScopeRoot(DependencyObject element) {
			Visual scope = FocusManager.GetFocusScope(element) as Visual;
			if (scope != null)
				return (VisualTreeHelper.GetParent(scope) == null);
			else {
				return true;
			}
		}
		/// <summary>
		/// Determines whether the specified mouse button event is over the button.
		/// </summary>
		/// <param name="e">The <see cref="MouseEventArgs" /> instance containing the event data.</param>
		/// <returns>
		/// 	<c>true</c> if the specified mouse button event is over the button; otherwise, <c>false</c>.
		/// </returns>
		internal bool IsMouseEventOverButton(MouseEventArgs e) {
			Point mousePoint = e.GetPosition(this);
			var buttonBounds = new Rect(new Point(0, 0), RenderSize);
			return buttonBounds.Contains(mousePoint);
		}
		/// <summary>
		/// Called when the <see cref="ButtonBase.IsChecked"/> property changes its value.
		/// </summary>
		private static void OnIsChecked(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			ButtonBase button = (ButtonBase)d;
			Boolean? newValue = (Boolean?)e.NewValue;
			ICheckableCommandParameter checkablenCommandParameter = button.CommandParameter as ICheckableCommandParameter;
			if (checkablenCommandParameter != null)
				checkablenCommandParameter.IsChecked = newValue;
			if (newValue == true)
				button.OnChecked();
			else if (newValue == false)
				button.OnUnchecked();
			else
				button.OnIndeterminate();
		}
		/// <summary>
		/// Handles the 'pressed' state from mouse movement.
		/// </summary>
		private void ProcessPressedStateFromMouseMovement() {
			var p = Mouse.PrimaryDevice.GetPosition(this);
			if (((p.X >= 0) && (p.X <= ActualWidth)) && ((p.Y >= 0) && (p.Y <= ActualHeight))) {
				if (!IsPressed) {
					IsPressed = true;
				}
			} else {
				if (IsPressed) {
					IsPressed = false;
				}
			}
		}

		/// <summary>
		/// Gets or sets a value that specifies when the <see cref="ControlBase.Click"/> event occurs.
		/// </summary>
		/// <value>One of the enumeration values that specifies when the <see cref="ControlBase.Click"/> event occurs.</value>
		public ClickMode ClickMode {
			get { return (ClickMode)GetValue(ButtonBase.ClickModeProperty); }
			set { SetValue(ButtonBase.ClickModeProperty, value); }
		}
		/// <summary>
		/// Gets or sets whether the control contains a popup.
		/// </summary>
		public bool HasPopup {
			get { return (Boolean)GetValue(ButtonBase.HasPopupProperty); }
			protected set { SetValue(ButtonBase.HasPopupProperty, value); }
		}
		/// <summary>
		/// Gets or sets whether the control is checked.
		/// </summary>
		public bool? IsChecked {
			get { return (Boolean?)GetValue(ButtonBase.IsCheckedProperty); }
			set { SetValue(ButtonBase.IsCheckedProperty, value); }
		}
		/// <summary>
		/// Gets or sets the image source small size.
		/// </summary>
		public Size ImageSourceSmallSize {
			get { return (Size)GetValue(ButtonBase.ImageSourceSmallSizeProperty); }
			set { SetValue(ButtonBase.ImageSourceSmallSizeProperty, value); }
		}
		/// <summary>
		/// Gets or sets the text that can be displayed to describe associated input gestures.
		/// </summary>
		/// <value>
		/// The text that can be displayed to describe associated input gestures.
		/// </value>
		/// <remarks>
		/// For example, a MenuItem could display the shortcut Ctrl+C for the Copy action.
		/// </remarks>
		[Localizability(LocalizationCategory.None)]
		public string InputGestureText {
			get { return (string)GetValue(ButtonBase.InputGestureTextProperty); }
			set { SetValue(ButtonBase.InputGestureTextProperty, value); }
		}
		/// <summary>
		/// Gets a value indicating whether the element is enabled in the user interface (UI).
		/// </summary>
		/// <value>True if the element is enabled and its command can execute; otherwise, false.</value>
		protected override bool IsEnabledCore {
			get {
				if (base.IsEnabledCore)
					return this.CanExecute;
				else {
					return false;
				}
			}
		}
		/// <summary>
		/// Gets a value indicating whether the control is currently pressed (in a mouse down state).
		/// </summary>
		public bool IsPressed {
			get { return (Boolean)GetValue(ButtonBase.IsPressedProperty); }
			private set { SetValue(ButtonBase.IsPressedPropertyKey, value); }
		}
		/// <summary>
		/// Computes the size of the control and updates its layout.
		/// </summary>
		/// <param name="constraint">The available size that parent elements can give to the child elements.</param>
		/// <returns>
		/// The calculated size.
		/// </returns>
		protected override Size MeasureOverride(Size constraint) {
			var idealSize = base.MeasureOverride(constraint);
			if (this.VariantSize == VariantSize.Large) {
				idealSize.Width = Math.Ceiling(idealSize.Width);
				if (idealSize.Width % 2 == 1)
					idealSize.Width += 1;
			}
			return idealSize;
		}
		/// <summary>
		/// Gets or sets the description text to display underneath menu items.
		/// </summary>
		[Localizability(LocalizationCategory.Text)]
		public string MenuItemDescription {
			get { return (String)GetValue(ButtonBase.MenuItemDescriptionProperty); }
			set { SetValue(ButtonBase.MenuItemDescriptionProperty, value); }
		}
		/// <summary>
		/// Called when the <see cref="ButtonBase.Checked"/> event occurs.
		/// </summary>
		protected virtual void OnChecked() {
			this.RaiseEvent(new RoutedEventArgs(ButtonBase.CheckedEvent, this));
		}
		/// <summary>
		/// Invoked when an unhandled click routed event reaches an element in its route that is derived from this class. Implement this method to add class handling for this event.
		/// </summary>
		/// <param name="e">The <see cref="ExecuteRoutedEventArgs"/> instance containing the event data.</param>
		protected override void OnClick(ExecuteRoutedEventArgs e) {
			base.OnClick(e);
			if (ClickMode == System.Windows.Controls.ClickMode.Press) {
				if (this.IsMouseCaptured) {
					this.ReleaseMouseCapture();
				}
			}
		}
		/// <summary>
		/// Called when the <see cref="ControlBase.Command"/> property changes.
		/// </summary>
		/// <param name="oldCommand">The old command.</param>
		/// <param name="newCommand">The new command.</param>
		protected override void OnCommandChanged(ICommand oldCommand, ICommand newCommand) {
			base.OnCommandChanged(oldCommand, newCommand);
			// Force the input gesture text to try and pull the displayable text out of the command
			this.CoerceValue(ButtonBase.InputGestureTextProperty);
		}
		/// <summary>
		/// Creates the <see cref="AutomationPeer"/> for this element.
		/// </summary>
		/// <returns>The automation peer for this element.</returns>
		protected override AutomationPeer OnCreateAutomationPeer() {
			return new RibbonControlAutomationPeer(this, AutomationControlType.Button);
		}
		/// <summary>
		/// Called when the <see cref="ButtonBase.Indeterminate"/> event occurs.
		/// </summary>
		protected virtual void OnIndeterminate() {
			this.RaiseEvent(new RoutedEventArgs(ButtonBase.IndeterminateEvent, this));
		}
		/// <summary>
		/// Called before the <see cref="UIElement.KeyDown" /> event occurs.
		/// </summary>
		/// <param name="e">The data for the event.</param>
		protected override void OnKeyDown(KeyEventArgs e) {
			base.OnKeyDown(e);
			if (this.ClickMode == System.Windows.Controls.ClickMode.Hover)
				return;

			if ((e.Key == Key.Space) || ((e.Key == Key.Return) && (this.Context == ControlContext.MenuItem))) {
				// Ignore Alt-based shortcuts
				if ((Keyboard.Modifiers & (ModifierKeys.Alt | ModifierKeys.Control)) == ModifierKeys.Alt)
					return;
				if ((this.IsMouseCaptured) || (e.OriginalSource != this))
					return;

				this.flags_.SetFlag(ButtonBaseFlags.IsClicking, true);
				IsPressed = true;
				this.CaptureMouse();
				if (this.ClickMode == System.Windows.Controls.ClickMode.Press)
					this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Keyboard));
				e.Handled = true;
			} else if ((e.Key == Key.Return) && (KeyboardNavigation.GetAcceptsReturn(this))) {
				if (e.OriginalSource != this)
					return;

				this.flags_.SetFlag(ButtonBaseFlags.IsClicking, false);
				IsPressed = false;
				if (this.IsMouseCaptured)
					this.ReleaseMouseCapture();
				this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Keyboard));

				if ((this.IsKeyboardFocused) && (!ButtonBase.IsFocusScopeRoot(this))) {
					// Close menus unless the button is in a menu and should stay open
					PopupOwner popupOwner = PopupControlService.GetPopupOwner(this);
					ContextMenu contextMenu = null;
					if (popupOwner == null)
						contextMenu = VisualTreeHelperExtended.GetAncestor(this, typeof(ContextMenu)) as ContextMenu;
					bool isInMenu = ((popupOwner != null) && (!Object.ReferenceEquals(popupOwner, this)) && (popupOwner.IsPopupOpen())) || (contextMenu != null);
					if ((!isInMenu) || (StaysOpenOnClick == false))
						Ribbon.SetShouldCloseMenusOnGuideModeChange(this, false);
				}
				e.Handled = true;
			} else if (this.flags_.CheckFlag(ButtonBaseFlags.IsClicking)) {
				// Any other key cancels a keyboard click in progress
				IsPressed = false;
				this.flags_.SetFlag(ButtonBaseFlags.IsClicking, false);
				if (this.IsMouseCaptured)
					this.ReleaseMouseCapture();
			}
		}
		/// <summary>
		/// Called before the <see cref="UIElement.KeyUp" /> event occurs.
		/// </summary>
		/// <param name="e">The data for the event.</param>
		protected override void OnKeyUp(KeyEventArgs e) {
			base.OnKeyUp(e);
			if (this.ClickMode == System.Windows.Controls.ClickMode.Hover)
				return;
			if ((e.Key != Key.Space) && ((e.Key != Key.Return) || (this.Context != ControlContext.MenuItem)))
				return;
			if (this.flags_.CheckFlag(ButtonBaseFlags.IsClicking) == false)
				return;
			// Ignore Alt-based shortcuts
			if ((Keyboard.Modifiers & (ModifierKeys.Alt | ModifierKeys.Control)) == ModifierKeys.Alt)
				return;

			this.flags_.SetFlag(ButtonBaseFlags.IsClicking, false);
			if (Mouse.PrimaryDevice.LeftButton != MouseButtonState.Released) {
				// The mouse is still down, so update the pressed state from its position
				if (this.IsMouseCaptured)
					this.ProcessPressedStateFromMouseMovement();
			} else {
				bool shouldClick = (this.IsPressed) && (this.ClickMode == System.Windows.Controls.ClickMode.Release);
				if (this.IsMouseCaptured)
					this.ReleaseMouseCapture();
				if (shouldClick)
					this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Keyboard));
			}
			e.Handled = true;
		}
		/// <summary>
		/// Called before the <see cref="UIElement.LostKeyboardFocus" /> event occurs.
		/// </summary>
		/// <param name="e">The data for the event.</param>
		protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e) {
			base.OnLostKeyboardFocus(e);
			switch (this.ClickMode) {
				case System.Windows.Controls.ClickMode.Hover:
					break;
				default:
					if (e.OriginalSource == this) {
						if (this.IsPressed) {
							this.IsPressed = false;
						}
						if (this.IsMouseCaptured) {
							this.ReleaseMouseCapture();
						}
						this.flags_.SetFlag(ButtonBaseFlags.IsClicking, false);
					}
					break;
			}
		}
		/// <summary>
		/// Called before the <see cref="UIElement.LostMouseCapture" /> event occurs.
		/// </summary>
		/// <param name="e">The data for the event.</param>
		protected override void OnLostMouseCapture(MouseEventArgs e) {
			base.OnLostMouseCapture(e);
			if (e.OriginalSource != this)
				return;
			if (this.ClickMode == System.Windows.Controls.ClickMode.Hover)
				return;
			if (this.flags_.CheckFlag(ButtonBaseFlags.IsClicking))
				return;

			if ((this.IsKeyboardFocused) && (!ButtonBase.IsFocusScopeRoot(this))) {
				// Close menus unless the button is in a menu and should stay open
				PopupOwner popupOwner = PopupControlService.GetPopupOwner(this);
				ContextMenu contextMenu = null;
				if (popupOwner == null)
					contextMenu = VisualTreeHelperExtended.GetAncestor(this, typeof(ContextMenu)) as ContextMenu;
				bool isInMenu = ((popupOwner != null) && (!Object.ReferenceEquals(popupOwner, this)) && (popupOwner.IsPopupOpen())) || (contextMenu != null);
				if ((!isInMenu) || (StaysOpenOnClick == false))
					Ribbon.SetShouldCloseMenusOnGuideModeChange(this, false);
			}
			IsPressed = false;
		}
		/// <summary>
		/// Occurs when the mouse is moved onto the control.
		/// </summary>
		/// <param name="e">Event data for the event.</param>
		protected override void OnMouseEnter(MouseEventArgs e) {
			base.OnMouseEnter(e);
			if (this.HandleClickFromMouseDownOrKeyboardRelease())
				e.Handled = true;
		}
		/// <summary>
		/// Occurs when the mouse is moved off the control.
		/// </summary>
		/// <param name="e">Event data for the event.</param>
		protected override void OnMouseLeave(MouseEventArgs e) {
			base.OnMouseLeave(e);
			if (this.HandleClickFromMouseDownOrKeyboardRelease())
				e.Handled = true;
		}
		/// <summary>
		/// Called before the <see cref="UIElement.MouseLeftButtonDown" /> event occurs.
		/// </summary>
		/// <param name="e">The data for the event.</param>
		protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e) {
			if (e.ChangedButton == MouseButton.Left) {
				switch (this.ClickMode) {
					case System.Windows.Controls.ClickMode.Hover:
						// Do nothing
						break;
					default:
						e.Handled = true;
						this.Focus();
						if (e.ButtonState == MouseButtonState.Pressed) {
							this.CaptureMouse();
							if (this.IsMouseCaptured) {
								if (e.ButtonState != MouseButtonState.Pressed) {
									// Handle case in which the mouse button was released during capture
									this.ReleaseMouseCapture();
								} else if ((this.IsPressed == false) && (this.IsMouseEventOverButton(e))) {
									IsPressed = true;
								}
							}
						}
						if ((this.ClickMode == System.Windows.Controls.ClickMode.Press) && (this.IsMouseEventOverButton(e))) {
							bool clickFailed = true;
							try {
								this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Mouse));
								clickFailed = false;
							} finally {
								if (clickFailed) {
									IsPressed = false;
									this.ReleaseMouseCapture();
								}
							}
						}
						break;
				}
			}
			base.OnMouseLeftButtonDown(e);
		}
		/// <summary>
		/// Called before the <see cref="UIElement.MouseLeftButtonUp" /> event occurs.
		/// </summary>
		/// <param name="e">The data for the event.</param>
		protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e) {
			if (e.ChangedButton == MouseButton.Left) {
				switch (this.ClickMode) {
					case System.Windows.Controls.ClickMode.Hover:
						break;
					default:
						e.Handled = true;
						bool isClicking = this.flags_.CheckFlag(ButtonBaseFlags.IsClicking);
						bool shouldClick = (!isClicking) && (this.IsPressed) && (this.ClickMode == System.Windows.Controls.ClickMode.Release);
						if ((this.IsMouseCaptured) && (!isClicking))
							this.ReleaseMouseCapture();
						if (shouldClick)
							this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Mouse));
						break;
				}
			}
			base.OnMouseLeftButtonUp(e);
		}
		/// <summary>
		/// Called when mouse movement occurs.
		/// </summary>
		/// <param name="e">Event data for the event.</param>
		protected override void OnMouseMove(MouseEventArgs e) {
			base.OnMouseMove(e);
			switch (this.ClickMode) {
				case System.Windows.Controls.ClickMode.Hover:
					break;
				default:
					if ((this.flags_.CheckFlag(ButtonBaseFlags.IsClicking) == false) && (Mouse.PrimaryDevice.LeftButton == MouseButtonState.Pressed)) {
						if (this.IsMouseCaptured) {
							this.ProcessPressedStateFromMouseMovement();
							e.Handled = true;
						}
					}
					break;
			}
		}
		/// <summary>
		/// Called before the click event occurs, and provide an opportunity to set a different command in the event arguments.
		/// </summary>
		/// <param name="e">The <see cref="ExecuteRoutedEventArgs"/> instance containing the event data.</param>
		protected override void OnPreviewClick(ExecuteRoutedEventArgs e) {
			PopupOwner popupOwner = PopupControlService.GetPopupOwner(this);
			if ((popupOwner != null) && (popupOwner.IsPopupOpen()) && (StaysOpenOnClick == false)) {
				// Close all popups
				PopupControlService.CloseAllPopups(PopupCloseReason.ControlClick);
			}
			base.OnPreviewClick(e);
		}
		/// <summary>
		/// Called when a dependency property changes its value.
		/// </summary>
		/// <param name="e">The <see cref="DependencyPropertyChangedEventArgs" /> that contains the event data.</param>
		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e) {
			base.OnPropertyChanged(e);
			if (ButtonBase.IsCheckedProperty == e.Property) {
				RibbonControlAutomationPeer peer = UIElementAutomationPeer.FromElement(this) as RibbonControlAutomationPeer;
				if (peer == null)
					return;
				peer.RaiseToggleValueChangedEvent((Boolean?)e.OldValue, (Boolean?)e.NewValue);
			}
		}
		/// <summary>
		/// Called when the value of the <see cref="FrameworkElement.RenderSize"/> property changes.
		/// </summary>
		/// <param name="sizeInfo">A <see cref="SizeChangedInfo"/> that contains information about this size change.</param>
		protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo) {
			base.OnRenderSizeChanged(sizeInfo);
			if ((this.flags_.CheckFlag(ButtonBaseFlags.IsClicking) == false) && (Mouse.PrimaryDevice.LeftButton == MouseButtonState.Pressed)) {
				if (this.IsMouseCaptured == true) {
					this.ProcessPressedStateFromMouseMovement();
				}
			}
		}
		/// <summary>
		/// Invoked just before a screen tip opens for this control.
		/// Override to provide custom logic responding to screen tip events.
		/// </summary>
		/// <param name="e">Event data about the routed event.</param>
		protected override void OnScreenTipOpening(RoutedEventArgs e) {
			base.OnScreenTipOpening(e);
			if (e.Handled == true)
				return;
			switch (this.Context) {
				case ControlContext.MenuItem:
					e.Handled = !ScreenTipService.IsScreenTipDefined(this);
					break;
				default:
					switch (this.VariantSize) {
						case VariantSize.Large:
						case VariantSize.Medium:
							if (ScreenTipService.IsScreenTipDefined(this)) {
								e.Handled = false;
							} else {
								e.Handled = (ScreenTipService.GetScreenTipSource(this) == null);
							}
							break;
					}
					break;
			}
		}
		/// <summary>
		/// Called when the <see cref="ButtonBase.Unchecked"/> event occurs.
		/// </summary>
		protected virtual void OnUnchecked() {
			this.RaiseEvent(new RoutedEventArgs(ButtonBase.UncheckedEvent, this));
		}
		/// <summary>
		/// Gets or sets a value indicating whether the button menu stays open once it is clicked.
		/// </summary>
		/// <value>
		/// <c>true</c> to allows the menu to stay open once clicked; otherwise, <c>false</c> to close the menu.
		/// </value>
		public bool StaysOpenOnClick {
			get { return (Boolean)GetValue(ButtonBase.StaysOpenOnClickProperty); }
			set { SetValue(ButtonBase.StaysOpenOnClickProperty, value); }
		}
		/// <summary>
		/// Updates whether the command can execute, along with the checked state from a checkable command parameter.
		/// </summary>
		protected override void UpdateCanExecute() {
			if (this.Command != null) {
				this.CanExecute = RibbonCommand.GetCanExecute(this);
			} else {
				this.CanExecute = true;
			}
			// Check the CommandParameter
			ICheckableCommandParameter checkableCommandParameter = this.CommandParameter as ICheckableCommandParameter;
			if ((checkableCommandParameter != null) && (checkableCommandParameter.Handled)) {
				this.IsChecked = checkableCommandParameter.IsChecked;
				// Reset handling, since CanExecuteChanged event may have modified this
				checkableCommandParameter.Handled = false;
			}
		}
	}
}
