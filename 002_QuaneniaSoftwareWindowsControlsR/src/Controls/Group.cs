using QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers;
using QuaneniaSoftware.Windows.Controls.Ribbon.Collections;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {
	/// <summary>
	/// Represents a group control that aggregates commands and display variants.
	/// </summary>
	[TemplatePart(Name = "PART_DialogLauncherButton", Type = typeof(System.Windows.Controls.Button))]
	[TemplatePart(Name = "PART_Popup", Type = typeof(Popup))]
	[TemplatePart(Name = "PART_ResizeGrip", Type = typeof(Thumb))]
	public class Group : Primitives.ItemsControlBase, ICommandSource, IPopupControl {

		[Flags]
		private enum SettingFlags {
			IgnoreNextMouseDown = 0x01,
			IsPopupToggledByMouseDown = 0x02,
			IsChangingVariantSize = 0x04,
			IsVariantLayoutBeingCalculated = 0x08,
			AreVariantsCalculated = 0x10,
			PopupOpeningEventHandled = 0x20,
			PopupClosedEventHandled = 0x40,
			IsPerformingExternalPopupOpen = 0x80,
			HasItems = 0x100,
		}

		// Private members
		private const string partDialogLauncherButton = "PART_DialogLauncherButton";
		private const string partPopup = "PART_Popup";
		private const string partResizeGrip = "PART_ResizeGrip";

		private GroupVariantCollection	variants			= new GroupVariantCollection();
		private SettingFlags settingFlags;
		private PopupCloseReason		popupCloseReason;
		private int count;
		private double[/* Size */][/* step */] measurements;

		/// <summary>Identifies the <see cref="PopupClosed"/> event.</summary>
		public static readonly RoutedEvent PopupClosedEvent = PopupControlService.PopupClosedEvent.AddOwner(typeof(Group));
		/// <summary>Identifies the <see cref="PopupOpened"/> event.</summary>
		public static readonly RoutedEvent PopupOpenedEvent = PopupControlService.PopupOpenedEvent.AddOwner(typeof(Group));
		/// <summary>Identifies the <see cref="PopupOpening"/> event.</summary>
		public static readonly RoutedEvent PopupOpeningEvent = PopupControlService.PopupOpeningEvent.AddOwner(typeof(Group));
		
		private static readonly DependencyPropertyKey isLabelCollapsiblePropertyKey = DependencyProperty.RegisterReadOnly("IsLabelCollapsible", typeof(bool), typeof(Group), new FrameworkPropertyMetadata(true));
		/// <summary>Identifies the <see cref="DialogLauncherKeyTipAccessText"/> dependency property.</summary>
		public static readonly DependencyProperty DialogLauncherKeyTipAccessTextProperty = DependencyProperty.Register("DialogLauncherKeyTipAccessText", typeof(string), typeof(Group), new FrameworkPropertyMetadata((PropertyChangedCallback)null));
		/// <summary>Identifies the <see cref="IsCollapsible"/> dependency property.</summary>
		public static readonly DependencyProperty IsCollapsibleProperty = DependencyProperty.Register("IsCollapsible", typeof(bool), typeof(Group), new FrameworkPropertyMetadata(true));
		/// <summary>Identifies the <see cref="IsLabelCollapsible"/> dependency property.</summary>
		public static readonly DependencyProperty IsLabelCollapsibleProperty = isLabelCollapsiblePropertyKey.DependencyProperty;
		/// <summary>Identifies the <see cref="IsPopupOpen"/> dependency property.</summary>
		public static readonly DependencyProperty IsPopupOpenProperty = PopupControlService.IsPopupOpenProperty.AddOwner(typeof(Group), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.AffectsRender));


		/// <summary>
		/// Occurs when the value of the <see cref="IsPopupOpen"/> property changes.
		/// </summary>
		[Description("Occurs when the value of the IsPopupOpen property changes.")]
		public event RoutedEventHandler PopupClosed {
			add { AddHandler(PopupClosedEvent, value); }
			remove { RemoveHandler(PopupClosedEvent, value); }
		}

		/// <summary>
		/// Occurs when the value of the <see cref="IsPopupOpen"/> property changes.
		/// </summary>
		[Description("Occurs when the value of the IsPopupOpen property changes.")]
		public event RoutedEventHandler PopupOpened {
			add { AddHandler(PopupOpenedEvent, value); }
			remove { RemoveHandler(PopupOpenedEvent, value); }
		}

		/// <summary>
		/// Occurs before the value of the <see cref="IsPopupOpen"/> proeprty changes.
		/// </summary>
		[Description("Occurs before the value of the IsPopupOpen property changes.")]
		public event EventHandler<CancelRoutedEventArgs> PopupOpening {
			add { AddHandler(PopupOpeningEvent, value); }
			remove { RemoveHandler(PopupOpeningEvent, value); }
		}


		/// <summary>
		/// Initializes the static resources.
		/// </summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static Group() {
			IsTabStopProperty.OverrideMetadata(
				typeof(Group),
				new FrameworkPropertyMetadata(false)
			);
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(Group), new FrameworkPropertyMetadata(typeof(Group)));

			Primitives.ItemsControlBase.VariantSizeProperty.OverrideMetadata(
				typeof(Group), 
				new FrameworkPropertyMetadata(
					VariantSize.Large,
					new PropertyChangedCallback(OnVariantSizePropertyValueChanged)
				)
			);
			CloneService.CanCloneToQuickAccessToolBarProperty.OverrideMetadata(
				typeof(Group), 
				new FrameworkPropertyMetadata(true)
			);
			KeyTipService.IsKeyTipScopeProperty.OverrideMetadata(
				typeof(Group), 
				new FrameworkPropertyMetadata(
					false,
					null,
					new CoerceValueCallback(CoerceIsKeyTipScope)
				)
			);
			ScreenTipService.ScreenTipIsEnabledProperty.OverrideMetadata(
				typeof(Group), 
				new FrameworkPropertyMetadata(false)
			);
			UIElement.FocusableProperty.OverrideMetadata(
				typeof(Group), 
				new FrameworkPropertyMetadata(false)
			);
		}

		/// <summary>
		/// Coerces the key tip scope value, forcing a key tip scope while the group is collapsed.
		/// </summary>
		/// <param name="element">The <see cref="DependencyObject"/> to coerce the value for.</param>
		/// <param name="value">The value to coerce.</param>
		/// <returns>The coerced value.</returns>
		private static object CoerceIsKeyTipScope(DependencyObject element, object value) {
			if ((element is Group) && (((Group)element).VariantSize == VariantSize.Collapsed))
				return true;

			return value;
		}

		/// <summary>
		/// Gets whether the specified flag is set.
		/// </summary>
		/// <param name="flag">The flag to examine.</param>
		/// <returns><c>true</c> if the flag is set; otherwise, <c>false</c>.</returns>
		private bool GetFlag(SettingFlags flag) {
			return ((settingFlags & flag) == flag);
		}

		/// <summary>
		/// Sets or clears the specified flag.
		/// </summary>
		/// <param name="flag">The flag to update.</param>
		/// <param name="value">Whether the flag is set.</param>
		private void SetFlag(SettingFlags flag, bool value) {
			if (value)
				settingFlags |= flag;
			else
				settingFlags &= ~flag;
		}

		bool IPopupControl.PopupOpeningEventHandled {
			get { return this.GetFlag(SettingFlags.PopupOpeningEventHandled); }
			set { this.SetFlag(SettingFlags.PopupOpeningEventHandled, value); }
		}

		bool IPopupControl.PopupClosedEventHandled {
			get { return this.GetFlag(SettingFlags.PopupClosedEventHandled); }
			set { this.SetFlag(SettingFlags.PopupClosedEventHandled, value); }
		}

		PopupCloseReason IPopupControl.PopupCloseReason {
			get { return popupCloseReason; }
			set { popupCloseReason = value; }
		}

		void IPopupControl.OnPopupClosed() {
			this.OnPopupClosed();
		}

		void IPopupControl.OnPopupOpened() {
			this.OnPopupOpened();
		}

		bool IPopupControl.OnPopupOpening() {
			return this.OnPopupOpening();
		}

		Popup IPopupControl.PopupPart {
			get { return (Popup)base.GetTemplateChild(partPopup); }
		}

		bool IPopupControl.PerformingExternalPopupOpen {
			get { return this.GetFlag(SettingFlags.IsPerformingExternalPopupOpen); }
			set { this.SetFlag(SettingFlags.IsPerformingExternalPopupOpen, value); }
		}

		Thumb IPopupControl.ResizeGrip {
			get { return (Thumb)base.GetTemplateChild(partResizeGrip); }
		}

		/// <summary>
		/// Gets the dialog launcher button part.
		/// </summary>
		/// <value>
		/// The dialog launcher button part.
		/// </value>
		private System.Windows.Controls.Button DialogLauncherButton {
			get { return (System.Windows.Controls.Button)base.GetTemplateChild(partDialogLauncherButton); }
		}

		/// <summary>
		/// Returns a value transformed from a point in relation to the button to one in relation to the group.
		/// </summary>
		private static Point GetKeyPagingKeyTipPlacementPoint(Size popupContainerSize, UIElement popupContainer, Point originalPlacement) {
			var button = (System.Windows.Controls.Primitives.ButtonBase)popupContainer;
			var group = button.TemplatedParent as Group;
			if (group == null)
				return originalPlacement;

			GeneralTransform transform = null;
			if (group.VariantSize == VariantSize.Collapsed) {
				var popup = ((IPopupControl)group).PopupPart;
				if ((popup != null) && (popup.Child != null))
					transform = popup.Child.TransformToDescendant(button);
			}
			else
				transform = group.TransformToDescendant(button);

			if (transform == null)
				return originalPlacement;

			var bounds = transform.TransformBounds(
				new Rect(new Point(), group.RenderSize)
			);
			var isMinimized = (group.VariantSize == VariantSize.Collapsed);

			if ((!isMinimized) && (BrowserInteropHelper.IsBrowserHosted))
				isMinimized = group.IsOnMinimizedRibbonPopup;

			originalPlacement.Y = KeyTipService.CalculateCenteredKeyTipOffset(bounds, popupContainerSize, isMinimized, 'D');

			return originalPlacement;
		}

		/// <summary>
		/// Gets the number of steps measured for the specified variant size.
		/// </summary>
		/// <param name="variantSize">The <see cref="VariantSize"/> to examine.</param>
		/// <returns>The number of measured steps.</returns>
		internal int GetStepCount(VariantSize variantSize) {
			return measurements[(int)variantSize].Length;
		}

		/// <summary>
		/// Clears the calculated variants and notifies the owning presenter.
		/// </summary>
		/// <param name="force">Whether the invalidation is forced.</param>
		private void InvalidateVariants(bool force) {
			this.SetFlag(SettingFlags.AreVariantsCalculated, false);

			var presenter = ItemsControl.ItemsControlFromItemContainer(this) as Primitives.GroupPresenter;
			if (presenter != null)
				presenter.InvalidateVariants(force);
		}

		/// <summary>
		/// Gets a value indicating whether the control is changing variant sizes.
		/// </summary>
		/// <value>
		/// <c>true</c> if the control is changing variant sizes; otherwise, <c>false</c>.
		/// </value>
		internal bool IsChangingVariantSize {
			get { return this.GetFlag(SettingFlags.IsChangingVariantSize); }
		}

		/// <summary>
		/// Gets whether the group is within a RibbonPopup for minimized Ribbon mode.
		/// </summary>
		internal bool IsOnMinimizedRibbonPopup {
			get {
				Ribbon ribbon = PopupControlService.FindOwningPopup(this) as Ribbon;
				if (ribbon != null)
					return ribbon.IsMinimized;

				return false;
			}
		}

		/// <summary>
		/// Calculates the measurements of each <see cref="GroupVariant"/>.
		/// </summary>
		/// <param name="forceMinimumVariants">if set to <c>true</c>, the default large, medium and small variants are measured instead of the <see cref="Variants"/> collection.</param>
		internal void CalculateVariants(bool forceMinimumVariants) {
			double maxWidth;

			// Quit if the variants are already calculated
			if (this.GetFlag(SettingFlags.AreVariantsCalculated))
				return;

			this.SetFlag(SettingFlags.IsVariantLayoutBeingCalculated, true);
			try {
				// Track initial settings
				var initialVariantSize = this.VariantSize;
				var initialStepCount = count;
				bool hadIsLabelCollapsible = this.IsLabelCollapsible;

				// Calculate step count
				int maxStepCount = 1;
				int maxLargeVariantStepIncreaseStepCount = 2;
				var ribbonGalleries = new List<RibbonGallery>();

				foreach (object content in this.Items) {
					var galleryContainer = content as RibbonGallery;
					if (galleryContainer != null) {
						if ((galleryContainer.MediumVariantColumnCount < galleryContainer.LargeVariantColumnCount) || (galleryContainer.CanAutoSize))
							ribbonGalleries.Add(galleryContainer);
					}
				}

				foreach (RibbonGallery galleryContainer in ribbonGalleries) {
					if (galleryContainer.MediumVariantColumnCount < galleryContainer.LargeVariantColumnCount)
						maxStepCount = Math.Max(maxStepCount, galleryContainer.LargeVariantColumnCount - galleryContainer.MediumVariantColumnCount + 1);
					if (galleryContainer.CanAutoSize)
						maxLargeVariantStepIncreaseStepCount = Math.Min(Math.Max(maxLargeVariantStepIncreaseStepCount, galleryContainer.Items.Count - galleryContainer.LargeVariantColumnCount + 2), 20);
				}

				// Prepare measurements
				measurements = new double[4][];
				for (int r = 0; r < measurements.Length; r++) {
					int stepCount = 1;
					switch ((VariantSize)r) {
						case VariantSize.Medium:
							stepCount = maxStepCount;
							break;
						case VariantSize.Large:
							stepCount = maxLargeVariantStepIncreaseStepCount;
							break;
					}

					measurements[r] = new double[stepCount];
					for (count = 0; count < stepCount; count++)
						measurements[r][count] = double.NaN;
				}

				// Large variant must always be supported
				bool hasCollapsedVariant = false;
				GroupVariantCollection localVariants = new GroupVariantCollection();
				localVariants.Add(new GroupVariant(0, VariantSize.Large));

				if (forceMinimumVariants) {
					localVariants.Add(new GroupVariant(0, VariantSize.Medium));
					localVariants.Add(new GroupVariant(0, VariantSize.Small));
				}
				else {
					foreach (GroupVariant element in Variants) {
						localVariants.Add(element);
						if (element.Size == VariantSize.Collapsed)
							hasCollapsedVariant = true;
					}
				}

				// Add a collapsed variant if supported
				if ((!hasCollapsedVariant) && (this.IsCollapsible))
					localVariants.Add(new GroupVariant(0, VariantSize.Collapsed));

				// Analyze
				foreach (GroupVariant variant in localVariants) {
					switch (variant.Size) {
						case VariantSize.Medium:
							variant.StepCount = maxStepCount;
							maxWidth = 20000;
							break;
						case VariantSize.Large:
							variant.StepCount = maxLargeVariantStepIncreaseStepCount;
							maxWidth = 30000;
							break;
						default:
							variant.StepCount = 1;
							maxWidth = 10000;
							break;
					}

					// Measure the first step
					this.SetVariantSize(variant.Size, 0, true);
					this.UpdateLayout();
					this.Measure(new Size(maxWidth, double.PositiveInfinity));
					measurements[(int)variant.Size][0] = this.DesiredSize.Width;

					int step = 1;

					// Measure the second large step
					if (variant.Size == VariantSize.Large) {
						this.SetVariantSize(variant.Size, step, false);
						this.UpdateLayout();
						this.Measure(new Size(maxWidth + 10000, double.PositiveInfinity));
						measurements[(int)variant.Size][step++] = this.DesiredSize.Width;
					}

					// Estimate the remaining steps from the gallery item sizes
					for (; step < variant.StepCount; step++) {
						measurements[(int)variant.Size][step] = measurements[(int)variant.Size][step - 1];

						foreach (RibbonGallery ribbonGallery in ribbonGalleries) {
							if ((variant.Size != VariantSize.Large) || (ribbonGallery.Items.Count >= ribbonGallery.LargeVariantColumnCount + step - 1))
								measurements[(int)variant.Size][step] += ribbonGallery.ItemSize.Width;
						}
					}
				}

				// Restore initial settings
				this.SetFlag(SettingFlags.AreVariantsCalculated, true);
				this.IsLabelCollapsible = hadIsLabelCollapsible;
				this.SetVariantSize(initialVariantSize, initialStepCount, hadIsLabelCollapsible);
				this.UpdateLayout();
			}
			finally {
				this.SetFlag(SettingFlags.IsVariantLayoutBeingCalculated, false);
			}
		}

		/// <summary>
		/// Gets the active variant.
		/// </summary>
		/// <param name="availableWidth">The available width.</param>
		/// <returns>The variant with the highest priority that fits in the available width.</returns>
		internal GroupVariant GetActiveVariant(int availableWidth) {
			GroupVariant result = new GroupVariant();

			GroupVariant[] variants = new GroupVariant[Variants.Count];
			Variants.CopyTo(variants, 0);
			Array.Sort(variants, new GroupVariant.PriorityComparer());
			foreach (GroupVariant element in variants) {
				if (element.Priority <= availableWidth)
					result = element;
				else
					break;
			}

			return result;
		}

		/// <summary>
		/// Calculates the desired size at the specified variant size.
		/// </summary>
		/// <param name="targetSize">The target <see cref="VariantSize"/> to get the width for.</param>
		/// <param name="step">The step that will be used by the <see cref="VariantSize"/>.</param>
		internal double GetDesiredWidthFromMinimumVariantSize(VariantSize targetSize, int step) {
			if (measurements == null)
				return 0;

			step = Math.Min(step, measurements[(int)targetSize].Length - 1);
			double result = measurements[(int)targetSize][step];
			if (!double.IsNaN(result))
				return result;

			// Get the smallest measured width of the variants at or above the target size
			result = Math.Max(0, measurements[(int)VariantSize.Large][step]);
			foreach (GroupVariant variant in Variants) {
				if (variant.Size >= targetSize)
					result = Math.Max(0, Math.Min(result, measurements[(int)variant.Size][step]));
			}

			return result;
		}

		/// <summary>
		/// Gets the minimum variant size supported by the group.
		/// </summary>
		/// <value>
		/// The minimum <see cref="VariantSize"/>.
		/// </value>
		internal VariantSize MinimumVariantSize {
			get {
				if (this.IsCollapsible)
					return VariantSize.Collapsed;

				if (variants.Count == 0)
					return VariantSize.Small;

				VariantSize result = VariantSize.Large;
				foreach (GroupVariant variant in variants) {
					if (variant.Size < result)
						result = variant.Size;
				}

				return result;
			}
		}

		/// <summary>
		/// Called when the <see cref="Primitives.ItemsControlBase.VariantSizeProperty"/> value is changed.
		/// </summary>
		/// <param name="sender">The <see cref="DependencyObject"/> owning the property.</param>
		/// <param name="eventArgs">The <see cref="DependencyPropertyChangedEventArgs"/> containing data about the property change.</param>
		private static void OnVariantSizePropertyValueChanged(DependencyObject sender, DependencyPropertyChangedEventArgs eventArgs) {
			Group that = (Group)sender;
			that.CoerceValue(KeyTipService.IsKeyTipScopeProperty);
		}

		/// <summary>
		/// Invokes variant content bindings and attaches the required ancestor bindings for the specified variant control.
		/// </summary>
		/// <param name="control">The variant control for which to attach bindings.</param>
		private void ProcessVariantContentBindings(Primitives.IVariantControl control) {
			// Connect content of StackPanel, RowPanel and RibbonGallery instances that match with Group.VariantSize
			// Anything else will just have their variant set directly
			if ((control is StackPanel) || (control is RibbonGallery) || (control is RowPanel)) {
				Binding binding = new Binding("VariantSize");
				binding.Source = this;
				binding.Converter = new IVariantSizeConverter();
				
				((FrameworkElement)control).SetBinding(Primitives.ControlBase.VariantSizeProperty, binding);
			}
			else {
				control.VariantSize = VariantSize.Large;
			}
		}

		/// <summary>
		/// Sets a particular <see cref="VariantSize"/> and step to utilize.
		/// </summary>
		/// <param name="variantSize">The <see cref="VariantSize"/></param>
		/// <param name="step">The step.</param>
		/// <param name="isLabelCollapsible">if set to <c>true</c> [is label collapsable.</param>
		internal void SetVariantSize(VariantSize variantSize, int step, bool isLabelCollapsible) {
			this.SetFlag(SettingFlags.IsChangingVariantSize, true);
			try {
				// Store step
				this.count = step;

				// Invalidate IsLabelCollapsible
				this.IsLabelCollapsible = isLabelCollapsible;

				// Set control variant size
				this.VariantSize = variantSize;

				// Iterate items
				foreach (object userItem in this.Items) {
					RibbonGallery ribbonGallery = userItem as RibbonGallery;
					if (ribbonGallery != null) {
						switch (variantSize) {
							case VariantSize.Small:
								ribbonGallery.ColumnCount = ribbonGallery.MediumVariantColumnCount;
								break;
							case VariantSize.Medium:
								ribbonGallery.ColumnCount = ribbonGallery.MediumVariantColumnCount + step;
								break;
							case VariantSize.Large:
								ribbonGallery.ColumnCount = ribbonGallery.LargeVariantColumnCount + Math.Max(0, step - 1);
								break;
						}
					}
				}
			}
			finally {
				this.SetFlag(SettingFlags.IsChangingVariantSize, false);
			}
		}

		/// <summary>
		/// Gets or sets the text to assign to the dialog launcher button's key tip.
		/// </summary>
		/// <value>
		/// The text to assign to the dialog launcher button's key tip.
		/// </value>
		[Localizability(LocalizationCategory.Text)]
		public string DialogLauncherKeyTipAccessText {
			get { return (string)base.GetValue(DialogLauncherKeyTipAccessTextProperty); }
			set { base.SetValue(DialogLauncherKeyTipAccessTextProperty, value); }
		}

		/// <summary>
		/// Invalidates variant content size calculations.
		/// </summary>
		public void InvalidateVariants() {
			this.InvalidateVariants(true);
		}

		/// <summary>
		/// Gets or sets a value indicating whether the repeated items of the control can be collapsed.
		/// </summary>
		/// <value>
		/// <c>true</c> if the repeated items of the control can be collapsed; otherwise, <c>false</c>.
		/// </value>
		public bool IsCollapsible {
			get { return (bool)base.GetValue(IsCollapsibleProperty); }
			set { base.SetValue(IsCollapsibleProperty, value); }
		}

		/// <summary>
		/// Gets a value indicating whether labels can be collapsed.
		/// </summary>
		/// <value>
		/// <c>true</c> if labels can be collapsed; otherwise, <c>false</c>.
		/// </value>
		public bool IsLabelCollapsible {
			get { return (bool)base.GetValue(IsLabelCollapsibleProperty); }
			private set { base.SetValue(isLabelCollapsiblePropertyKey, value); }
		}

		/// <summary>
		/// Gets or sets a value indicating whether the popup is open.
		/// </summary>
		/// <value>
		///   <c>true</c> if the popup is open; otherwise, <c>false</c>.
		/// </value>
		public bool IsPopupOpen {
			get { return (bool)base.GetValue(IsPopupOpenProperty); }
			set { base.SetValue(IsPopupOpenProperty, value); }
		}

		bool IPopupControl.IsPopupOpen {
			get { return this.IsPopupOpen; }
			set { this.IsPopupOpen = value; }
		}

		/// <summary>
		/// Measures the child elements of a <see cref="T:System.Windows.Controls.ItemsControl"/> in anticipation of arranging them during the <see cref="M:System.Windows.Controls.ItemsControl.ArrangeOverride(System.Windows.Size)"/> pass.
		/// </summary>
		/// <param name="constraint">An upper limit <see cref="T:System.Windows.Size"/> that should not be exceeded.</param>
		/// <returns>
		/// A <see cref="T:System.Windows.Size"/> representing the amount of layout space needed.
		/// </returns>
		protected override Size MeasureOverride(Size constraint) {
			var desiredSize = base.MeasureOverride(constraint);
			desiredSize = new Size(Math.Round(desiredSize.Width), desiredSize.Height);

			if (this.GetFlag(SettingFlags.AreVariantsCalculated)) {
				if (!this.GetFlag(SettingFlags.IsVariantLayoutBeingCalculated)) {
					if (!this.GetFlag(SettingFlags.IsChangingVariantSize)) {

						// Invalidate the variants when the measured width no longer matches
						double optimalDesiredWidth = GetDesiredWidthFromMinimumVariantSize(this.VariantSize, this.count);
						if (optimalDesiredWidth != desiredSize.Width) {
							if ((this.count <= 1) && (Items.Count > 0))
								this.InvalidateVariants(false);
						}
					}
				}
			}

			return desiredSize;
		}

		/// <summary>
		/// Builds the visual tree for the <see cref="T:System.Windows.Controls.ItemsControl"/> when a new template is applied.
		/// </summary>
		public override void OnApplyTemplate() {
			base.OnApplyTemplate();

			// Adjust key tip placement for better display in the ribbon control
			var dialogLauncherButton = this.DialogLauncherButton;
			if (dialogLauncherButton != null)
				KeyTipService.SetCustomKeyTipPlacementCallback(dialogLauncherButton, new CustomKeyTipPlacementCallback(GetKeyPagingKeyTipPlacementPoint));
		}

		/// <summary>
		/// Returns class-specific <see cref="T:System.Windows.Automation.Peers.AutomationPeer"></see> subclass to associate with the 
		/// <see cref="Group"/>
		/// </summary>
		/// <returns>
		/// The class-specific subclass of <see cref="T:System.Windows.Automation.Peers.AutomationPeer"></see>.
		/// </returns>
		protected override AutomationPeer OnCreateAutomationPeer() {
			return new RibbonControlAutomationPeer(this, AutomationControlType.Group);
		}

		/// <summary>
		/// Called when the items of the control change.
		/// </summary>
		protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e) {
			base.OnItemsChanged(e);

			// Set variant layout
			switch (e.Action) {
				case NotifyCollectionChangedAction.Add:
				case NotifyCollectionChangedAction.Replace:
					foreach (object item in e.NewItems) {
						var control = item as Primitives.IVariantControl;
						if (control == null)
							control = ItemContainerGenerator.ContainerFromItem(item) as Primitives.IVariantControl;
						if (control != null) {
							control.Context = ControlContext.RibbonTabGroupItem;
							this.ProcessVariantContentBindings(control);
						}
					}
					break;
				case NotifyCollectionChangedAction.Reset:
					foreach (object item in this.Items) {
						var control = item as Primitives.IVariantControl;
						if (control == null)
							control = ItemContainerGenerator.ContainerFromItem(item) as Primitives.IVariantControl;
						if (control != null) {
							control.Context = ControlContext.RibbonTabGroupItem;
							this.ProcessVariantContentBindings(control);
						}
					}
					break;
			}

			bool hasItems = this.GetFlag(SettingFlags.HasItems);
			bool hasOneOrMoreItems = (this.Items.Count > 0);
			this.SetFlag(SettingFlags.HasItems, hasOneOrMoreItems);

			// Invalidate the calculated variants
			if ((this.GetFlag(SettingFlags.AreVariantsCalculated)) &&
				(!this.GetFlag(SettingFlags.IsVariantLayoutBeingCalculated)) &&
				(!this.GetFlag(SettingFlags.IsChangingVariantSize)) &&
				(hasItems || hasOneOrMoreItems)) {
				this.InvalidateVariants(false);
			}
		}

		/// <summary>
		/// Handles the <see cref="E:System.Windows.Input.Keyboard.KeyTipAccessed"/> routed event when it reaches a
		/// control in which it has been handled.
		/// </summary>
		/// <param name="keyTipAccessText">The key tip access text.</param>
		/// <returns>
		///     <c>true</c> if the the event is handled in a control; otherwise, <c>false</c>.
		/// </returns>
		protected override bool OnKeyTipAccessed(string keyTipAccessText) {
			if (this.DialogLauncherKeyTipAccessText == keyTipAccessText) {
				this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.KeyTip));
				return true;
			}

			// Open the popup
			this.IsPopupOpen = true;

			return false;
		}

		/// <summary>
		/// Called before the <see cref="E:System.Windows.UIElement.MouseLeftButtonDown"/> event
		/// occurs.
		/// </summary>
		/// <param name="e">The data for the event.</param>
		protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e) {
			bool ignoreMouseDown = this.GetFlag(SettingFlags.IgnoreNextMouseDown);
			if (ignoreMouseDown)
				this.SetFlag(SettingFlags.IgnoreNextMouseDown, false);

			if (!e.Handled && (this.VariantSize == VariantSize.Collapsed)) {
				if (IsMouseOver) {
					e.Handled = true;

					if (!ignoreMouseDown) {
						this.SetFlag(SettingFlags.IsPopupToggledByMouseDown, true);
						this.IsPopupOpen = !this.IsPopupOpen;
					}
					return;
				}
			}

			base.OnMouseLeftButtonDown(e);
		}

		/// <summary>
		/// Raises the <see cref="Group.PopupClosedEvent"/> routed event.
		/// </summary>
		protected virtual void OnPopupClosed() {
			this.RaiseEvent(new RoutedEventArgs(PopupClosedEvent, this));
		}

		/// <summary>
		/// raises the <see cref="Group.PopupOpenedEvent" /> routed event.
		/// </summary>
		protected virtual void OnPopupOpened() {
			this.RaiseEvent(new RoutedEventArgs(PopupOpenedEvent, this));
		}

		/// <summary>
		/// Raises the <see cref="Group.PopupOpeningEvent"/> routed event.
		/// </summary>
		/// <returns><c>true</c> if opening may proceed; otherwise, <c>false</c>.</returns>
		protected virtual bool OnPopupOpening() {
			CancelRoutedEventArgs e = new CancelRoutedEventArgs(PopupOpeningEvent, this);
			this.RaiseEvent(e);
			return !e.Cancel;
		}

		/// <summary>
		/// Handles the PreviewMouseLeftButtonDown event.
		/// </summary>
		/// <param name="e">The <see cref="MouseButtonEventArgs"/> instance containing the event data.</param>
		protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e) {
			// When the popup is open, a press outside the bounds of the group must not toggle the popup
			Rect bounds = new Rect(new Point(), RenderSize);
			bool isMouseOver = bounds.Contains(e.GetPosition(this));

			this.SetFlag(
				SettingFlags.IgnoreNextMouseDown, 
				(this.IsPopupOpen && !isMouseOver)
			);

			base.OnPreviewMouseLeftButtonDown(e);
		}

		/// <summary>
		/// Called when a <see cref="E:System.Windows.Input.Mouse.PreviewMouseLeftButtonUp"/> event occurs.
		/// </summary>
		/// <param name="e">The data for the event.</param>
		protected override void OnPreviewMouseLeftButtonUp(MouseButtonEventArgs e) {
			// Complete a popup toggle started by the mouse press
			if (this.GetFlag(SettingFlags.IsPopupToggledByMouseDown)) {
				this.SetFlag(SettingFlags.IsPopupToggledByMouseDown, false);

				if ((Mouse.DirectlyOver == null) || (Mouse.DirectlyOver.GetType().Name == "KeyTipChainVisual")) {
					e.Handled = true;
				}
			}

			base.OnPreviewMouseLeftButtonUp(e);
		}

		/// <summary>
		/// Gets the variants.
		/// </summary>
		/// <value>
		/// The variants.
		/// </value>
		public GroupVariantCollection Variants {
			get { return this.variants; }
		}
	}
}
