using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers;
using QuaneniaSoftware.Windows.Controls.Ribbon.Collections;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
	
	/// <summary>
	/// Represents a tab that can be displayed in a <see cref="Ribbon"/> control.
	/// </summary>
	[ContentProperty("Items")]
	[TemplatePart(Name = PartLabel, Type = typeof(TextBlock))]
	public class Tab : ButtonBase {
		
		// Constants
		internal const int LabelMarginMax = 12;
		internal const int LabelMarginMin = 4;
		internal const int NormalPadding = 20;
		private const string PartLabel = "PART_Label";
		
		// Fields
		private RibbonControlCollection<Group>	itemsReference;
		private double							labelActualWidth;
		
		private static readonly DependencyPropertyKey IsContextualTabPropertyKey = DependencyProperty.RegisterReadOnly("IsContextualTab", typeof(bool), typeof(Tab), new FrameworkPropertyMetadata(false));
		
		/// <summary>
		/// Identifies the <see cref="IsContextualTab"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsContextualTabProperty = IsContextualTabPropertyKey.DependencyProperty;
		
		private static readonly DependencyPropertyKey IsFirstTabInContextualTabGroupPropertyKey = DependencyProperty.RegisterReadOnly("IsFirstTabInContextualTabGroup", typeof(bool), typeof(Tab), new FrameworkPropertyMetadata(false));
		
		/// <summary>
		/// Identifies the <see cref="IsFirstTabInContextualTabGroup"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsFirstTabInContextualTabGroupProperty = IsFirstTabInContextualTabGroupPropertyKey.DependencyProperty;
		
		private static readonly DependencyPropertyKey IsLastTabInContextualTabGroupPropertyKey = DependencyProperty.RegisterReadOnly("IsLastTabInContextualTabGroup", typeof(bool), typeof(Tab), new FrameworkPropertyMetadata(false));
		
		/// <summary>
		/// Identifies the <see cref="IsLastTabInContextualTabGroup"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsLastTabInContextualTabGroupProperty = IsLastTabInContextualTabGroupPropertyKey.DependencyProperty;
		
		private static readonly DependencyPropertyKey IsMouseOverTabPropertyKey = DependencyProperty.RegisterReadOnly("IsMouseOverTab", typeof(bool), typeof(Tab), new FrameworkPropertyMetadata(false));
		
		/// <summary>
		/// Identifies the <see cref="IsMouseOverTab"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsMouseOverTabProperty = IsMouseOverTabPropertyKey.DependencyProperty;
		
		/// <summary>
		/// Identifies the <see cref="IsSelected"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsSelectedProperty = DependencyProperty.Register("IsSelected", typeof(bool), typeof(Tab), new FrameworkPropertyMetadata(false, new PropertyChangedCallback(OnIsSelectedPropertyChanged)));
		
		private static readonly DependencyPropertyKey IsTextTruncatedPropertyKey = DependencyProperty.RegisterReadOnly("IsTextTruncated", typeof(bool), typeof(Tab), new FrameworkPropertyMetadata(false));
		
		/// <summary>
		/// Identifies the <see cref="IsTextTruncated"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsTextTruncatedProperty = IsTextTruncatedPropertyKey.DependencyProperty;
		
		private static readonly DependencyPropertyKey IsTintedPropertyKey = DependencyProperty.RegisterReadOnly("IsTinted", typeof(bool), typeof(Tab), new FrameworkPropertyMetadata(false));
		
		/// <summary>
		/// Identifies the <see cref="IsTinted"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsTintedProperty = IsTintedPropertyKey.DependencyProperty;
		
		// Internal GroupScrollOffsetProperty, used internally to store value
		internal static readonly DependencyProperty GroupScrollOffsetProperty = DependencyProperty.Register("GroupScrollOffset", typeof(double), typeof(Tab), new FrameworkPropertyMetadata((double)0));
		
		private static readonly DependencyPropertyKey SeparatorOpacityPropertyKey = DependencyProperty.RegisterReadOnly("SeparatorOpacity", typeof(double), typeof(Tab), new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsRender));
		
		/// <summary>
		/// Identifies the <see cref="SeparatorOpacity"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty SeparatorOpacityProperty = SeparatorOpacityPropertyKey.DependencyProperty;
		
		/// <summary>
		/// Identifies the <see cref="TintColor"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty TintColorProperty = DependencyProperty.Register("TintColor", typeof(Color), typeof(Tab), new FrameworkPropertyMetadata(Colors.Transparent, new PropertyChangedCallback(OnTintColorPropertyChanged)));
		
		private static readonly DependencyPropertyKey TintedHoverBackgroundPropertyKey = DependencyProperty.RegisterReadOnly("TintedHoverBackground", typeof(Brush), typeof(Tab), new FrameworkPropertyMetadata(Brushes.Transparent));
		
		/// <summary>
		/// Identifies the <see cref="TintedHoverBackground"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty TintedHoverBackgroundProperty = TintedHoverBackgroundPropertyKey.DependencyProperty;
		
		private static readonly DependencyPropertyKey TintedSelectedBackgroundPropertyKey = DependencyProperty.RegisterReadOnly("TintedSelectedBackground", typeof(Brush), typeof(Tab), new FrameworkPropertyMetadata(Brushes.Transparent));
		
		/// <summary>
		/// Identifies the <see cref="TintedSelectedBackground"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty TintedSelectedBackgroundProperty = TintedSelectedBackgroundPropertyKey.DependencyProperty;
		
		private static readonly DependencyPropertyKey TintedSelectedInnerBorderBrushPropertyKey = DependencyProperty.RegisterReadOnly("TintedSelectedInnerBorderBrush", typeof(Brush), typeof(Tab), new FrameworkPropertyMetadata(Brushes.Transparent));
		
		/// <summary>
		/// Identifies the <see cref="TintedSelectedInnerBorderBrush"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty TintedSelectedInnerBorderBrushProperty = TintedSelectedInnerBorderBrushPropertyKey.DependencyProperty;
		
		private static readonly DependencyPropertyKey TintedSelectedOuterBorderBrushPropertyKey = DependencyProperty.RegisterReadOnly("TintedSelectedOuterBorderBrush", typeof(Brush), typeof(Tab), new FrameworkPropertyMetadata(Brushes.Transparent));
		
		/// <summary>
		/// Identifies the <see cref="TintedSelectedOuterBorderBrush"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty TintedSelectedOuterBorderBrushProperty = TintedSelectedOuterBorderBrushPropertyKey.DependencyProperty;
		
		/// <summary>
		/// Initializes the <see cref="Tab"/> class.
		/// </summary>
		#if CODE_ANALYSIS
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		#endif
		static Tab() {
			
			// Override metadata
			ControlBase.LabelProperty.OverrideMetadata(typeof(Tab), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnLabelPropertyChanged)));
			ButtonBase.ClickModeProperty.OverrideMetadata(typeof(Tab), new FrameworkPropertyMetadata(ClickMode.Press));
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(Tab), new FrameworkPropertyMetadata(typeof(Tab)));
			KeyboardNavigation.AcceptsReturnProperty.OverrideMetadata(typeof(Tab), new FrameworkPropertyMetadata(false));
			KeyTipService.CustomKeyTipPlacementCallbackProperty.OverrideMetadata(typeof(Tab), new FrameworkPropertyMetadata(new CustomKeyTipPlacementCallback(GetTransformOffset)));
			KeyTipService.IsKeyTipScopeProperty.OverrideMetadata(typeof(Tab), new FrameworkPropertyMetadata(true));
			UIElement.VisibilityProperty.OverrideMetadata(typeof(Tab), new FrameworkPropertyMetadata(Visibility.Visible, new PropertyChangedCallback(OnVisibilityPropertyChanged)));
			
			// Register class handler AccessKeyPressed event
			EventManager.RegisterClassHandler(typeof(Tab), AccessKeyManager.AccessKeyPressedEvent, new AccessKeyPressedEventHandler(RibbonControlService.OnAccessKeyPressed));
			
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="Tab"/> class.
		/// </summary>
		public Tab() {
			// Initialize label in designer
			if (DesignerProperties.GetIsInDesignMode(this)) Label = "Home";
		}
		
		#region Private

		// Gets the transform offset for a specific element
		private static Point GetTransformOffset(Size availableSize, UIElement renderObject, Point transformOffset) {
			
			// Check for the text block
			Tab tab = (Tab)renderObject;
			TextBlock textBlock = tab.LabelControl;
			if (textBlock != null) {
				
				// Calculate the visual offset from the tab
				GeneralTransform childTransformInverse = textBlock.TransformToAncestor(renderObject);
				Point visualOffset = childTransformInverse.Transform(new Point(0, 0));
				
				// Adjust the transform offset
				return new Point(transformOffset.X, Math.Round(visualOffset.Y + textBlock.FontFamily.Baseline * textBlock.FontSize));
				
			}
			
			// Return the original offset if it couldn't be adjusted
			return transformOffset;
			
		}
		
		// Brings the ribbon into view
		private void BringRibbonIntoView() {
			// Get the ribbon
			Ribbon ribbon = (Ribbon)VisualTreeHelperExtended.GetAncestor(this, typeof(Ribbon));
			if (ribbon == null) return;
			// If the ribbon is already visible, there's nothing to do.
			if (!ribbon.IsMinimized) return;
			// Open the popup to bring the ribbon into view
			if (!ribbon.IsMinimizedPopupOpen) ribbon.IsMinimizedPopupOpen = true;
		}

		private static void OnIsSelectedPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			// Make sure the value is true
			Tab tab = (Tab)d;
			if (!tab.IsSelected) return;

			Ribbon ribbon = null;

			// Find the ribbon through the tab strip if available
			QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.TabStrip tabStrip = System.Windows.Controls.ItemsControl.ItemsControlFromItemContainer(tab) as QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.TabStrip;
			if (tabStrip != null) ribbon = tabStrip.TemplatedParent as Ribbon;
			else if (tab.IsContextualTab) {
				// Check groups
				ContextualTabGroup contextualTabGroup = tab.Parent as ContextualTabGroup;
				if (contextualTabGroup != null) ribbon = contextualTabGroup.Parent as Ribbon;
			}
			else {
				// Check using parent as fallback
				ribbon = tab.Parent as Ribbon;
			}
			if (ribbon == null) return;
			if (ribbon.IsBindingTabs) return;
			// Ensure the tab is currently in the active tabs collection
			if (!ribbon.ActiveTabs.Contains(tab)) return;
			if (ribbon.SelectedTab == tab) return;
			
			// Update selected tab
			ribbon.SelectedTab = tab;
		}

		private static void OnLabelPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			// Get the tab
			Tab tab = (Tab)d;
			if (!tab.IsVisible) return;
			// Find the tab strip if available
			QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.TabStrip tabStrip = System.Windows.Controls.ItemsControl.ItemsControlFromItemContainer(tab) as QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.TabStrip;
			if (tabStrip == null) return;
			// Fire measure on the tab strip
			tabStrip.InvalidateMeasure();
			tabStrip.UpdateLayout();
			// Get the containing ribbon
			Ribbon ribbon = tabStrip.TemplatedParent as Ribbon;
			// Update the layout in the ribbon
			if (ribbon != null) ribbon.SetTabGroupLayoutDirty(true);
		}

		private static void OnTintColorPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			// Check the tint color
			Tab tab = (Tab)d;
			if (tab.TintColor.A == 0) {
				
				// Use transparent background
				tab.TintedSelectedBackground = Brushes.Transparent;
				tab.TintedSelectedOuterBorderBrush = Brushes.Transparent;
				tab.TintedSelectedInnerBorderBrush = Brushes.Transparent;
				tab.TintedHoverBackground = Brushes.Transparent;
				tab.IsTinted = false;
				
			}
			else {
				
				// Create the tinted background
				tab.TintedSelectedBackground = new LinearGradientBrush(new GradientStopCollection(new GradientStop[] {
					new GradientStop(tab.TintColor, 0.06d),
					new GradientStop(Colors.Transparent, 0.11d),
					new GradientStop(tab.TintColor, 0.12d),
					new GradientStop(Colors.Transparent, 3d)
				}), 90d) { Opacity = 0.45d };
				
				// Create the tinted border
				tab.TintedSelectedOuterBorderBrush = new SolidColorBrush(tab.TintColor) { Opacity = 0.5d };
				tab.TintedSelectedInnerBorderBrush = new SolidColorBrush(tab.TintColor) { Opacity = 0.2d };
				
				// Create the tinted hover background
				tab.TintedHoverBackground = new RadialGradientBrush(new GradientStopCollection(new GradientStop[] {
					new GradientStop(Colors.Transparent, 0.2d),
					new GradientStop(tab.TintColor, 1d)
				})) { Opacity = 0.3d, Center = new Point(0.5d, 0.2d), GradientOrigin = new Point(0.5d, 0.2d), RadiusX = 0.8d, RadiusY = 0.8d };
				
				// Indicate that the tab is tinted
				tab.IsTinted = true;
				
			}
		}

		private static void OnVisibilityPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			// Find the tab strip if available
			QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.TabStrip tabStrip = System.Windows.Controls.ItemsControl.ItemsControlFromItemContainer(d) as QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives.TabStrip;
			if (tabStrip != null) {
				// Get the containing ribbon
				Ribbon ribbon = tabStrip.TemplatedParent as Ribbon;
				// Update the layout in the ribbon
				if (ribbon != null) ribbon.OnTabVisibilityChanged();
			}
			else {
				// Check for the ribbon as the direct parent
				Ribbon ribbon = ((Tab)d).Parent as Ribbon;
				if (ribbon != null) ribbon.OnTabVisibilityChanged();
			}
		}
		#endregion

		#region Internal

		// Gets or sets the GroupScrollOffset property value (used internally to animate the scroll position)
		internal double GroupScrollOffset {
			get { return (double)GetValue(GroupScrollOffsetProperty); }
			set { SetValue(GroupScrollOffsetProperty, value); }
		}

		// Gets the IdealMaxWidth property value (the tab width at which the tab content is no longer clipped)
		internal double IdealMaxWidth {
			get { return LabelMarginMax + this.labelActualWidth + LabelMarginMax + 1; }
		}

		// Gets or sets a value indicating whether the mouse is moving over the tab
		internal bool IsMouseOverTab {
			get { return (bool)GetValue(IsMouseOverTabProperty); }
			set { SetValue(IsMouseOverTabPropertyKey, value); }
		}

		// Gets the label control from the template
		private TextBlock LabelControl {
			get { return (TextBlock)GetTemplateChild(PartLabel); }
		}

		// Gets or sets the LabelMargin
		internal double LabelMargin {
			get { return Padding.Left; }
			set { Padding = new Thickness(value, 0, value, 0); }
		}

		// Gets the ResizeMaxWidth property value (the max width for the tab during group expansion)
		internal double ResizeMaxWidth {
			get {
				ContextualTabGroup ctabGroup = Parent as ContextualTabGroup;
				return IdealMaxWidth + (ctabGroup != null ? ctabGroup.TabAdditionalPadding : 0);
			}
		}

		// Gets the ResizeMaxWidth property value (the max width for the tab during ribbon resize when the padding is still at its min)
		internal double ResizeMaxWidthMinPadding {
			get {
				return LabelMarginMin + this.labelActualWidth + LabelMarginMin + 1;
			}
		}
		
		// Gets the ResizeMinWidth property value (the min width for the tab during ribbon resize)
		internal double ResizeMinWidth {
			get {
				return LabelMarginMin + Math.Min(NormalPadding, this.labelActualWidth) + LabelMarginMin + 1;
			}
		}

		#endregion Internal
		
		#region Public
		
		/// <summary>
		/// Gets a value indicating whether this tab is a contextual tab.
		/// </summary>
		/// <value>
		/// <c>true</c> if this tab is a contextual tab; otherwise, <c>false</c>.
		/// </value>
		public bool IsContextualTab {
			get { return (bool)GetValue(IsContextualTabProperty); }
			internal set { SetValue(IsContextualTabPropertyKey, value); }
		}
		
		/// <summary>
		/// Gets whether this tab is the first tab in a contextual tab group.
		/// </summary>
		/// <value>
		/// <c>true</c> if this tab is the first tab in a contextual tab group; otherwise, <c>false</c>.
		/// </value>
		public bool IsFirstTabInContextualTabGroup {
			get { return (bool)GetValue(IsFirstTabInContextualTabGroupProperty); }
			internal set { SetValue(IsFirstTabInContextualTabGroupPropertyKey, value); }
		}
		
		/// <summary>
		/// Gets whether this tab is the last tab in a contextual tab group.
		/// </summary>
		/// <value>
		/// <c>true</c> if this tab is the last tab in a contextual tab group; otherwise, <c>false</c>.
		/// </value>
		public bool IsLastTabInContextualTabGroup {
			get { return (bool)GetValue(IsLastTabInContextualTabGroupProperty); }
			internal set { SetValue(IsLastTabInContextualTabGroupPropertyKey, value); }
		}
		
		/// <summary>
		/// Gets or sets whether this tab is the selected tab.
		/// </summary>
		/// <value>
		/// <c>true</c> if this tab is the selected tab; otherwise, <c>false</c>.  The default value is <c>false</c>.
		/// </value>
		/// <remarks>The tab will not actually be selected until it is in the <see cref="Ribbon.ActiveTabs"/> collection.</remarks>
		public bool IsSelected {
			get { return (bool)GetValue(IsSelectedProperty); }
			set { SetValue(IsSelectedProperty, value); }
		}
		
		/// <summary>
		/// Gets a value indicating whether a tab's text is truncated.
		/// </summary>
		/// <value>
		/// <c>true</c> if <see cref="Tab.Label"/> is truncated due to its current width; otherwise, <c>false</c>.
		/// </value>
		public bool IsTextTruncated {
			get { return (bool)GetValue(IsTextTruncatedProperty); }
			private set { SetValue(IsTextTruncatedPropertyKey, value); }
		}

		/// <summary>
		/// Gets whether this tab is tinted.
		/// </summary>
		/// <value>
		/// <c>true</c> if this tab is tinted; otherwise, <c>false</c>.
		/// </value>
		public bool IsTinted {
			get { return (bool)GetValue(IsTintedProperty); }
			private set { SetValue(IsTintedPropertyKey, value); }
		}

		/// <summary>
		/// Gets the collection of groups that are children of this tab.
		/// </summary>
		/// <value>The collection of groups that are children of this tab.</value>
		/// <exception cref="InvalidOperationException">Cannot add the object because it is already owned by another <see cref="RibbonControlCollection"/> instance.</exception>
		public RibbonControlCollection<Group> Items {
			get {
				// Lazily create the collection
				if (itemsReference == null) itemsReference = new RibbonControlCollection<Group>(this, ControlContext.RibbonTabGroup);	
				// Return the collection
				return itemsReference;
			}
		}
		
		/// <summary>
		/// Gets an enumerator for the logical child elements of this element.
		/// </summary>
		protected override IEnumerator LogicalChildren {
			get { return Items.GetEnumerator(); }
		}

		/// <summary>
		/// Gets or sets the SeparatorOpacity value.
		/// </summary>
		/// <value>The SeparatorOpacity value.</value>
		public double SeparatorOpacity {
			get { return (double)GetValue(SeparatorOpacityProperty); }
			internal set { SetValue(SeparatorOpacityPropertyKey, value); }
		}

		/// <summary>
		/// Gets or sets the color used to tint the <see cref="Tab"/>.
		/// </summary>
		/// <value>The <see cref="Color"/> used to tint the <see cref="Tab"/>. The default value is <see cref="Colors.Transparent"/>.</value>
		public Color TintColor {
			get { return (Color)GetValue(TintColorProperty); }
			set { SetValue(TintColorProperty, value); }
		}

		/// <summary>
		/// Gets the tinted hover background brush based on the current <see cref="TintColor"/>.
		/// </summary>
		/// <value>A <see cref="RadialGradientBrush"/> based on the current <see cref="TintColor"/>.</value>
		public Brush TintedHoverBackground {
			get { return (Brush)GetValue(TintedHoverBackgroundProperty); }
			private set { SetValue(TintedHoverBackgroundPropertyKey, value); }
		}

		/// <summary>
		/// Gets the tinted selected background brush based on the current <see cref="TintColor"/>.
		/// </summary>
		/// <value>A <see cref="LinearGradientBrush"/> based on the current <see cref="TintColor"/>.</value>
		public Brush TintedSelectedBackground {
			get { return (Brush)GetValue(TintedSelectedBackgroundProperty); }
			private set { SetValue(TintedSelectedBackgroundPropertyKey, value); }
		}

		/// <summary>
		/// Gets the tinted selected inner border brush based on the current <see cref="TintColor"/>.
		/// </summary>
		/// <value>A <see cref="SolidColorBrush"/> based on the current <see cref="TintColor"/>.</value>
		public Brush TintedSelectedInnerBorderBrush {
			get { return (Brush)GetValue(TintedSelectedInnerBorderBrushProperty); }
			private set { SetValue(TintedSelectedInnerBorderBrushPropertyKey, value); }
		}

		/// <summary>
		/// Gets the tinted selected outer border brush based on the current <see cref="TintColor"/>.
		/// </summary>
		/// <value>A <see cref="SolidColorBrush"/> based on the current <see cref="TintColor"/>.</value>
		public Brush TintedSelectedOuterBorderBrush {
			get { return (Brush)GetValue(TintedSelectedOuterBorderBrushProperty); }
			private set { SetValue(TintedSelectedOuterBorderBrushPropertyKey, value); }
		}

		#endregion
		
		#region Overridden

		/// <summary>
		/// When overridden in a derived class, measures the size needed to accommodate the control and its contents.
		/// </summary>
		/// <param name="availableSize">The size of the available area.</param>
		protected override Size MeasureOverride(Size availableSize) {
			
			// Update the width of the label
			if (Label != null) {
				Typeface typeface = new Typeface(FontFamily, FontStyle, FontWeight, FontStretch);
				FormattedText formattedText = new FormattedText(Label, System.Globalization.CultureInfo.CurrentCulture, FlowDirection, typeface, FontSize, Brushes.Black);
				labelActualWidth = formattedText.Width;
			}
			else labelActualWidth = 0;
			
			return base.MeasureOverride(availableSize);
		}

		/// <summary>
		/// Raises the <see cref="System.Windows.Controls.Primitives.ButtonBase.AccessKey(System.Windows.Input.AccessKeyEventArgs)" /> event using the event data that is provided.
		/// </summary>
		/// <param name="e">Event data for the event.</param>
		protected override void OnAccessKey(AccessKeyEventArgs e) {
			if (e.IsMultiple) {
				// Call the base class event
				base.OnAccessKey(e);
				return;
			}
			// Check to see if the access key was pressed with the ALT key
			if ((Keyboard.Modifiers & ModifierKeys.Alt) != ModifierKeys.Alt) return;
			// Focus the tab immediately (this works around the tab item's ability to lose keyboard focus when the ribbon scrolls)
			this.Focus();
			// Bring the tab into view
			BringRibbonIntoView();
			// Get the ribbon
			Ribbon ribbon = (Ribbon)VisualTreeHelperExtended.GetAncestor(this, typeof(Ribbon));
			if (ribbon == null) return;
			// Show keytips
			KeyTipService.Current.ShowKeyTips(ribbon, this);
		}
		
		/// <summary>
		/// Raises the <see cref="Tab.Click"/> event.
		/// </summary>
		/// <param name="e">Arguments associated with the event.</param>
		/// <remarks>Raises the <see cref="ButtonBase.Click"/> event.</remarks>
		protected override void OnClick(ExecuteRoutedEventArgs e) {
			
			// Select the tab
			Ribbon ribbon = (Ribbon)VisualTreeHelperExtended.GetAncestor(this, typeof(Ribbon));
			if ((ribbon != null) && (!ribbon.IsSelectingTab) && (ribbon.SelectedTab != this)) {
				
				// Determine whether keyboard focus is on the currently selected tab
				bool wasCurrentTabFocused = (ribbon.SelectedTab != null ? ribbon.SelectedTab.IsKeyboardFocused : false);
				// Select the tab
				ribbon.SelectedTab = this;
				
				// Ensure the relevant popup opens if keyboard focus was on the previous tab
				if ((wasCurrentTabFocused) && (e.Reason == ExecuteReason.Mouse)) Ribbon.OnAutoExecute(this, false);
			}
			
			// Call the base class event
			base.OnClick(e);
		}

		/// <summary>
		/// When overridden in a derived class, returns class-specific <see cref="System.Windows.Automation.Peers.AutomationPeer"/> subclass to be used by the automation infrastructure.
		/// </summary>
		/// <returns>The class-specific subclass of <see cref="System.Windows.Automation.Peers.AutomationPeer"/>.</returns>
		protected override AutomationPeer OnCreateAutomationPeer() {
			return new TabAutomationPeer(this);
		}
		
		/// <summary>
		/// Raises the <see cref="FrameworkElement.IsKeyboardFocusedChanged"/> event.
		/// </summary>
		/// <param name="e">A <see cref="DependencyPropertyChangedEventArgs"/> that contains the event data.</param>
		protected override void OnIsKeyboardFocusedChanged(DependencyPropertyChangedEventArgs e) {
			// Call the base class implementation
			base.OnIsKeyboardFocusedChanged(e);
			// Check if the tab item has keyboard focus
			if (!IsKeyboardFocused) return;
			Ribbon ribbon = (Ribbon)VisualTreeHelperExtended.GetAncestor(this, typeof(Ribbon));
			if (ribbon == null) return;
			// If tab is already selected, there's nothing else to do.
			if (ribbon.SelectedTab == this) return;
			if (ribbon.IsSelectingTab) return;
			// Update selected tab
			ribbon.SelectedTab = this;
		}

		/// <summary>
		/// In a class derived from the <see cref="KeyTipService"/> class, when overridden, processes a KeyTip accessing.
		/// </summary>
		/// <param name="keyTipAccessText">The access text entered by the user that resulted in the KeyTip activation.</param>
		/// <returns>
		/// <strong>true</strong> if the KeyTip element has been accessed; otherwise, <strong>false</strong>.
		/// </returns>
		protected override bool OnKeyTipAccessed(string keyTipAccessText) {
			// Focus the tab immediately (this works around the tab item's ability to lose keyboard focus when the ribbon scrolls)
			this.Focus();
			// Bring the tab into view
			BringRibbonIntoView();
			return false;
		}

		/// <summary>
		/// A class-specific override of the <see cref="UIElement.OnMouseLeave"/> event that provides feedback to the container when the mouse leaves the <see cref="Tab"/>.
		/// </summary>
		/// <param name="e">Event arguments that identify the values for the <see cref="Tab"/>.</param>
		protected override void OnMouseLeave(MouseEventArgs e) {
			if (IsMouseOverTab) IsMouseOverTab = false;
			base.OnMouseLeave(e);
		}

		/// <summary>
		/// Raises the <see cref="UIElement.MouseLeftButtonDown"/> event.
		/// </summary>
		/// <param name="e">A <see cref="MouseButtonEventArgs"/> that contains the event data.</param>
		/// <remarks>Allows <see cref="Tab"/> to be selected by simply pressing the left mouse button down.  This fast response makes for a more responsive tab selection.</remarks>
		protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e) {
			// Detect left button down
			if (IsMouseOverTab) {
				// Click the tab
				RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Mouse));
				e.Handled = true;
			}
		}
		
		/// <summary>
		/// A class-specific override of the <see cref="UIElement.OnMouseMove"/> event that provides feedback to the container when the mouse moves over the <see cref="Tab"/>.
		/// </summary>
		/// <param name="e">Event arguments that identify the values for the <see cref="Tab"/>.</param>
		protected override void OnMouseMove(MouseEventArgs e) {
			Rect controlRect = new Rect(new Point(), RenderSize);
			if (IsMouseOverTab != controlRect.Contains(e.GetPosition(this))) IsMouseOverTab = !IsMouseOverTab;
			base.OnMouseMove(e);
		}
		
		/// <summary>
		/// Called when any part of the layout system has determined the render sizes of all children and the final size of the current instance.
		/// </summary>
		/// <param name="sizeInfo">A <see cref="SizeChangedInfo"/> that contains information about the <see cref="FrameworkElement.RenderSize"/> changes.</param>
		protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo) {
			
			// Call the base class function
			base.OnRenderSizeChanged(sizeInfo);
			
			// Check to see if text is truncated
			IsTextTruncated = (ActualWidth < ResizeMaxWidthMinPadding);
			
		}
		
		#endregion
		
	}
	
}
