using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.Resources;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	/// <summary>
	/// Represents an item gallery.
	/// </summary>
	public abstract partial class GalleryBase : ItemsControlBase {
		private object _commandParameter;

		/// <summary>
		/// Identifies the <see cref="ActiveItemChanged"/> routed event.
		/// </summary>
		public static readonly RoutedEvent ActiveItemChangedEvent;

		/// <summary>
		/// Identifies the <see cref="ItemClick"/> routed event.
		/// </summary>
		public static readonly RoutedEvent ItemClickEvent;

		/// <summary>
		/// Identifies the <see cref="SelectedItemChanged"/> routed event.
		/// </summary>
		public static readonly RoutedEvent SelectedItemChangedEvent;

		private static readonly DependencyPropertyKey ItemSizePropertyKey;
		private static readonly DependencyPropertyKey ActiveItemPropertyKey;

		/// <summary>
		/// Identifies the <see cref="ActiveItem"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ActiveItemProperty;

		/// <summary>
		/// Identifies the <see cref="IsPreviewEnabled"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsPreviewEnabledProperty;

		/// <summary>
		/// Identifies the <see cref="IsSelectionHighlightVisible"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsSelectionHighlightVisibleProperty;

		/// <summary>
		/// Identifies the <see cref="ItemSize"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ItemSizeProperty;

		/// <summary>
		/// Identifies the <see cref="SelectedItem"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty SelectedItemProperty;

		/// <summary>
		/// Identifies the <see cref="ZoomedInItemTemplate"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ZoomedInItemTemplateProperty;

		/// <summary>
		/// Identifies the <see cref="ZoomedInItemTemplateSelector"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ZoomedInItemTemplateSelectorProperty;

		/// <summary>
		/// Occurs when the <see cref="ActiveItem"/> property is changed.
		/// </summary>
		[Description("Occurs when the ActiveItem property is changed.")]
		public event EventHandler<ObjectPropertyChangedRoutedEventArgs> ActiveItemChanged { add { AddHandler(ActiveItemChangedEvent, value); } remove { RemoveHandler(ActiveItemChangedEvent, value); } }

		/// <summary>
		/// Occurs after a click event occurs on an item in the control.
		/// </summary>
		[Description("Occurs after a click event occurs on an item in the control.")]
		public event EventHandler<ObjectItemRoutedEventArgs> ItemClick { add { AddHandler(ItemClickEvent, value); } remove { RemoveHandler(ItemClickEvent, value); } }

		/// <summary>
		/// Occurs when the <see cref="SelectedItem"/> property is changed.
		/// </summary>
		[Description("Occurs when the SelectedItem property is changed.")]
		public event EventHandler<ObjectPropertyChangedRoutedEventArgs> SelectedItemChanged { add { AddHandler(SelectedItemChangedEvent, value); } remove { RemoveHandler(SelectedItemChangedEvent, value); } }

		/// <summary>
		/// Initializes the <see cref="GalleryBase"/> class.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static GalleryBase() {
			ActiveItemChangedEvent = RibbonControlService.ActiveItemChangedEvent.AddOwner(typeof(GalleryBase));
			ItemClickEvent = RibbonControlService.ItemClickEvent.AddOwner(typeof(GalleryBase));
			SelectedItemChangedEvent = EventManager.RegisterRoutedEvent("SelectedItemChanged", RoutingStrategy.Bubble, typeof(EventHandler<ObjectPropertyChangedRoutedEventArgs>), typeof(GalleryBase));
			ItemSizePropertyKey = DependencyProperty.RegisterReadOnly("ItemSize", typeof(Size), typeof(GalleryBase), new FrameworkPropertyMetadata(Size.Empty));
			ActiveItemPropertyKey = DependencyProperty.RegisterReadOnly("ActiveItem", typeof(object), typeof(GalleryBase), new FrameworkPropertyMetadata(null, ActiveItemPropertyChanged));
			ActiveItemProperty = ActiveItemPropertyKey.DependencyProperty;
			IsPreviewEnabledProperty = DependencyProperty.Register("IsPreviewEnabled", typeof(bool), typeof(GalleryBase), new FrameworkPropertyMetadata(false));
			IsSelectionHighlightVisibleProperty = DependencyProperty.Register("IsSelectionHighlightVisible", typeof(bool), typeof(GalleryBase), new FrameworkPropertyMetadata(true, IsSelectionHighlightVisiblePropertyChanged));
			ItemSizeProperty = ItemSizePropertyKey.DependencyProperty;
			SelectedItemProperty = DependencyProperty.Register("SelectedItem", typeof(object), typeof(GalleryBase), new FrameworkPropertyMetadata(null, SelectedItemPropertyChanged));
			ZoomedInItemTemplateProperty = DependencyProperty.Register("ZoomedInItemTemplate", typeof(DataTemplate), typeof(GalleryBase), new FrameworkPropertyMetadata(null, ZoomedInItemTemplatePropertyChanged));
			ZoomedInItemTemplateSelectorProperty = DependencyProperty.Register("ZoomedInItemTemplateSelector", typeof(DataTemplateSelector), typeof(GalleryBase), new FrameworkPropertyMetadata(null, ZoomedInItemTemplateSelectorPropertyChanged));

			// IsTabStop
			IsTabStopProperty.OverrideMetadata(typeof(GalleryBase), new FrameworkPropertyMetadata(false));

			// Focusable
			FocusableProperty.OverrideMetadata(typeof(GalleryBase), new FrameworkPropertyMetadata(false));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="GalleryBase"/> class.
		/// </summary>
		protected GalleryBase() {
			ItemContainerGenerator.StatusChanged += this.ItemContainerGeneratorStatusChanged;
		}

		private static bool DependencyPropertyEquals(object left, object right) {
			SolidColorBrush leftBrush = left as SolidColorBrush;
			SolidColorBrush rightBrush = right as SolidColorBrush;
			if ((leftBrush != null) && (rightBrush != null))
				return ((leftBrush.Color == rightBrush.Color) && (leftBrush.Opacity == rightBrush.Opacity));
			return left.Equals(right);
		}

		/// <summary>
		/// Gets a value indicating whether the can be zoomed in.
		/// </summary>
		/// <value>
		/// <c>true</c> if the item can zoom in, otherwise <c>false</c>.
		/// </value>
		internal bool CanZoomIn {
			get { return ((this.ZoomedInItemTemplate != null) || (this.ZoomedInItemTemplateSelector != null)); }
		}
		
		internal void CancelPreview() {
			if (this.ActiveItem != null)
				this.SetValue(ValueCommandParameterAction.CancelPreview, ExecuteReason.Unknown);
		}

		internal void NotifyClick(GalleryItem item, ExecuteReason reason) {
			this.SelectedItem = item.DataContext;
			this.SetValue(ValueCommandParameterAction.Commit, reason);
			this.OnItemClick(new ObjectItemRoutedEventArgs(item.DataContext));
		}

		internal void NotifyMouseEnter(GalleryItem item) {
			if (this.ActiveItem != item.DataContext) {
				this.ActiveItem = item.DataContext;
				this.SetValue(ValueCommandParameterAction.Preview, ExecuteReason.Mouse);
			}
		}

		private static void ActiveItemPropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs e) {
			((GalleryBase)obj).OnActiveItemChanged(e.OldValue, e.NewValue);
		}

		private static void IsSelectionHighlightVisiblePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {			
			GalleryBase sender = (GalleryBase)d;
			if (sender.SelectedItem is DependencyObject) {
				GalleryItem item = sender.ItemContainerGenerator.ContainerFromItem(sender.SelectedItem) as GalleryItem;
				if (item != null)
					if (!true.Equals(e.NewValue))
						item.IsSelected = false;
					else
						item.IsSelected = true;
			}
		}

		private void ItemContainerGeneratorStatusChanged(object sender, EventArgs e) {
			if (!this.IsSelectionHighlightVisible)
				return;
			if (this.SelectedItem != null) {
				GalleryItem item;
				if (ItemContainerGenerator.Status != GeneratorStatus.ContainersGenerated)
					return;
				item = ItemContainerGenerator.ContainerFromItem(this.SelectedItem) as GalleryItem;
				if (item != null)
					item.IsSelected = true;
			}
		}

		private static void SelectedItemPropertyChanged(DependencyObject obj, DependencyPropertyChangedEventArgs e) {
			GalleryBase sender = (GalleryBase)obj;

			// Clear selection from previous item
			if (sender.IsSelectionHighlightVisible) {
				GalleryItem item = (e.OldValue != null ? sender.ItemContainerGenerator.ContainerFromItem(e.OldValue) : null) as GalleryItem;
				if (item != null)
					item.IsSelected = false;
			}

			// Select new item
			if (sender.IsSelectionHighlightVisible) {
				GalleryItem item = (e.NewValue != null ? sender.ItemContainerGenerator.ContainerFromItem(e.NewValue) : null) as GalleryItem;
				if (item != null)
					item.IsSelected = true;				
			}

			sender.OnSelectedItemChanged(e.OldValue, e.NewValue);
			sender.ActiveItem = sender.SelectedItem;
		}

		private static void ZoomedInItemTemplatePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {

			bool canZoomIn = ((d as GalleryBase).CanZoomIn);

			// Update all items
			foreach (object item in (d as GalleryBase).Items) {
				GalleryItem galleryItem = item as GalleryItem;
				if (galleryItem == null)
					galleryItem = (d as GalleryBase).ItemContainerGenerator.ContainerFromItem(item) as GalleryItem;
				if (galleryItem != null)
					galleryItem.CanZoomIn = canZoomIn;
			}
		}

		private static void ZoomedInItemTemplateSelectorPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			bool canZoomIn = ((d as GalleryBase).CanZoomIn);

			// Update all items
			foreach (object item in (d as GalleryBase).Items) {
				GalleryItem galleryItem = item as GalleryItem;
				if (galleryItem == null)
					galleryItem = (d as GalleryBase).ItemContainerGenerator.ContainerFromItem(item) as GalleryItem;
				if (galleryItem != null)
					galleryItem.CanZoomIn = canZoomIn;
			}
		}

		private void SetValue(ValueCommandParameterAction action, ExecuteReason reason) {
			if (action != ValueCommandParameterAction.Preview)
				this.ActiveItem = this.SelectedItem;
			this.SetValue(action);
			if (action == ValueCommandParameterAction.Commit)
				this.RaiseClickEvent(new ExecuteRoutedEventArgs(reason));
			else if (this.IsPreviewEnabled)
				RibbonCommand.UpdateSingle(this);
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
		private void SetValue(ValueCommandParameterAction action) {
			IValueCommandParameter parameter = this.CommandParameter as IValueCommandParameter;
			if (parameter == null)
				return;
			parameter.Action = action;
			parameter.PreviewValue = this.ExtractDataItem(this.ActiveItem);
			try {
				parameter.ConversionException = null;
				parameter.Value = this.ExtractDataItem(this.SelectedItem);
			}
			catch (Exception ex) {
				parameter.ConversionException = ex;
				parameter.Value = this.ExtractDataItem(this.SelectedItem);
			}
			parameter.UpdatedValue = parameter.Value;
		}

		/// <summary>
		/// Gets the object representing the active item.
		/// </summary>
		/// <value>An <see cref="GalleryItem"/> value indicating the object that represents the active item.</value>
		public object ActiveItem {
			get { return this.GetValue(ActiveItemProperty); }
			private set { this.SetValue(ActiveItemPropertyKey, value); }
		}

		/// <summary>
		/// Coerces a value for the <see cref="CommandParameter"/>.
		/// </summary>
		/// <param name="obj">The object whose value is being coerced.</param>
		/// <param name="value">The value being coerced.</param>
		/// <returns>The coerced value.</returns>
		protected override object CoerceCommandParameter(DependencyObject obj, object value) {
			if ((this.Command != null) && (value == null)) {
				if (this._commandParameter == null)
					this._commandParameter = new ObjectValueCommandParameter();
				return this._commandParameter;
			}
			return value;
		}

		/// <summary>
		/// Extracts the data item.
		/// </summary>
		/// <param name="itemContainer">The item container.</param>
		/// <returns>The data item.</returns>
		protected virtual object ExtractDataItem(object itemContainer) {
			GalleryItem item = itemContainer as GalleryItem;
			if ((item != null) && (item.Content != null))
				return item.Content;
			return itemContainer;
		}

		/// <summary>
		/// Creates or identifies the element that is used to display the given item.
		/// </summary>
		/// <returns>The element that is used to display the given item.</returns>
		protected override DependencyObject GetContainerForItemOverride() {
			return new GalleryItem();
		}

		/// <summary>
		/// Determines if the specified item is (or is eligible to be) its own container.
		/// </summary>
		/// <param name="item">The object to check.</param>
		/// <returns>
		/// 	<c>true</c> if the item is (or is eligible to be) its own container; otherwise, <c>false</c>.
		/// </returns>
		protected override bool IsItemItsOwnContainerOverride(object item) {
			return (item is GalleryItem);
		}

		/// <summary>
		/// Gets or sets a value indicating whether by hover previews are enabled.
		/// </summary>
		/// <value>
		/// <c>true</c> if the previews are enabled; otherwise, <c>false</c>.
		/// </value>
		public bool IsPreviewEnabled {
			get { return (bool)this.GetValue(IsPreviewEnabledProperty); }
			set { this.SetValue(IsPreviewEnabledProperty, value); }
		}

		/// <summary>
		/// Gets or sets a value indicating whether the select item should be highlighted.
		/// </summary>
		/// <value>
		/// <c>true</c> if the highlight is visible; otherwise, <c>false</c>.
		/// </value>
		public bool IsSelectionHighlightVisible {
			get { return (bool)this.GetValue(IsSelectionHighlightVisibleProperty); }
			set { this.SetValue(IsSelectionHighlightVisibleProperty, value); }
		}

		/// <summary>
		/// Gets the size of the item's preview.
		/// </summary>
		/// <value>The size of the item's preview.</value>
		public Size ItemSize {
			get { return (Size)this.GetValue(ItemSizeProperty); }
			internal set { this.SetValue(ItemSizePropertyKey, value); }
		}

		/// <summary>
		/// Called when the <see cref="ActiveItem"/> property is changed.
		/// </summary>
		/// <param name="oldActiveItem">The old active item.</param>
		/// <param name="newActiveItem">The new active item.</param>
		protected virtual void OnActiveItemChanged(object oldActiveItem, object newActiveItem) {
			ObjectPropertyChangedRoutedEventArgs args = new ObjectPropertyChangedRoutedEventArgs(ActiveItemChangedEvent, oldActiveItem, newActiveItem);
			args.Source = this;
			this.RaiseEvent(args);
		}

		protected override void OnClick(ExecuteRoutedEventArgs e) {
			this.SetValue(ValueCommandParameterAction.Commit);
			base.OnClick(e);

			// Don't logically close unless we have keyboard focus
			if (this.IsKeyboardFocusWithin)
				Ribbon.CloseParentPopupFromChild(this, false);
		}

		/// <summary>
		/// Called when the <see cref="ItemClick"/> event occurs.
		/// </summary>
		/// <param name="e">An <see cref="ObjectItemRoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnItemClick(ObjectItemRoutedEventArgs e) {
			e.RoutedEvent = ItemClickEvent;
			e.Source = this;
			this.RaiseEvent(e);
		}

		/// <summary>
		/// Called before the <see cref="MouseLeave"/> event occurs.
		/// </summary>
		/// <param name="e">The event data.</param>
		protected override void OnMouseLeave(MouseEventArgs e) {
			base.OnMouseLeave(e);

			// If the mouse is still within the gallery, ignore the event.  This could happen when the
			// popup is beneath the mouse and a rapid mouse move results in the item container leaving
			// the item but not the item gallery itself.
			Rect bounds = new Rect(new Point(0, 0), this.RenderSize);
			if (this.IsVisible && bounds.Contains(e.GetPosition(this)))
				return;

			this.CancelPreview();
		}

		/// <summary>
		/// Called when the <see cref="SelectedItem"/> property is changed.
		/// </summary>
		/// <param name="oldSelectedItem">The old first item.</param>
		/// <param name="newSelectedItem">The new first item.</param>
		protected virtual void OnSelectedItemChanged(object oldSelectedItem, object newSelectedItem) {
			ObjectPropertyChangedRoutedEventArgs args = new ObjectPropertyChangedRoutedEventArgs(SelectedItemChangedEvent, oldSelectedItem, newSelectedItem);
			args.Source = this;
			this.RaiseEvent(args);
		}

		/// <summary>
		/// Prepares the specified element to display the specified item.
		/// </summary>
		/// <param name="element">Element that is used to display the specified item.</param>
		/// <param name="item">Specified item to display.</param>
		protected override void PrepareContainerForItemOverride(DependencyObject element, object item) {
			base.PrepareContainerForItemOverride(element, item);

			//set gallery item properties
			GalleryItem galleryItem = element as GalleryItem;
			if (galleryItem != null) {

				galleryItem.CanZoomIn = CanZoomIn;

				//copy the item's screentip settings when the item is not its own container
				if (element != item) {
					DependencyObject sourceDependencyObject = item as DependencyObject;
					if (sourceDependencyObject != null) {
						ScreenTipService.SetScreenTipDescription(galleryItem, ScreenTipService.GetScreenTipDescription(sourceDependencyObject));
						ScreenTipService.SetScreenTipFooter(galleryItem, ScreenTipService.GetScreenTipFooter(sourceDependencyObject));
						ScreenTipService.SetScreenTipHeader(galleryItem, ScreenTipService.GetScreenTipHeader(sourceDependencyObject));
						ScreenTipService.SetScreenTipHelpUri(galleryItem, ScreenTipService.GetScreenTipHelpUri(sourceDependencyObject));
						ScreenTipService.SetScreenTipImageSource(galleryItem, ScreenTipService.GetScreenTipImageSource(sourceDependencyObject));
						ScreenTipService.SetScreenTipIsEnabled(galleryItem, ScreenTipService.GetScreenTipIsEnabled(sourceDependencyObject));
					}
				}
			}

		}

		/// <summary>
		/// Gets or sets the object representing the selected item.
		/// </summary>
		/// <value>An <see cref="GalleryItem"/> value indicating the object that represents the selected item.</value>
		public object SelectedItem {
			get { return this.GetValue(SelectedItemProperty); }
			set { this.SetValue(SelectedItemProperty, value); }
		}

		/// <summary>
		/// Updates the <see cref="ICommandSource.CanExecute"/> property.
		/// </summary>
		protected override void UpdateCanExecute() {
			if (this.Command != null)
				this.IsEnabled = RibbonCommand.CanExecute(this);

			if (this.IsKeyboardFocusWithin)
				return;

			IValueCommandParameter parameter = this.CommandParameter as IValueCommandParameter;
			if ((parameter != null) && parameter.Handled) {
				if (parameter.UpdatedValue == null)
					this.SelectedItem = null;
				else
					foreach (object item in this.Items) {
						if (DependencyPropertyEquals(this.ExtractDataItem(item), parameter.UpdatedValue)) {
							this.SelectedItem = item;
							break;
						}
					}
				parameter.Handled = false;
				return;
			}
		}

		/// <summary>
		/// Gets or sets a style, template, or template selector used to style items that are zoomed in.
		/// </summary>
		/// <value>The template, style or template selector used to style zoomed in items.</value>
		public DataTemplate ZoomedInItemTemplate {
			get { return (DataTemplate)this.GetValue(ZoomedInItemTemplateProperty); }
			set { this.SetValue(ZoomedInItemTemplateProperty, value); }
		}

		/// <summary>
		/// Gets or sets a style, template, or template selector used to style items that are zoomed in.
		/// </summary>
		/// <value>The template, style or template selector used to style zoomed in items.</value>
		public DataTemplateSelector ZoomedInItemTemplateSelector {
			get { return (DataTemplateSelector)this.GetValue(ZoomedInItemTemplateSelectorProperty); }
			set { this.SetValue(ZoomedInItemTemplateSelectorProperty, value); }
		}
	}
}
