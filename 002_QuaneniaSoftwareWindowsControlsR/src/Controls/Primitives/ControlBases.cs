// Base controls and parts of the QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives namespace
// that the ribbon's controls derive from or use; the ribbon's source lacks them.
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {

	/// <summary>A control whose size follows its container's variant size.</summary>
	internal interface IVariantControl {
		ControlContext Context { get; set; }
		VariantSize VariantSize { get; set; }
	}

	/// <summary>A control that splits its items into those shown and those in an overflow popup.</summary>
	internal interface IOverflowableItemsControl {
		INotifyCollectionChanged OverflowedItems { get; }
		INotifyCollectionChanged VisibleItems { get; }
	}

	/// <summary>The base of the ribbon's command controls.</summary>
	public abstract class ControlBase : Control, ICommandSource, IVariantControl, ILabelProvider, IScreenTipCommandSource {
		private EventHandler canExecuteChangedHandler;

		public static readonly RoutedEvent ClickEvent = EventManager.RegisterRoutedEvent("Click", RoutingStrategy.Bubble, typeof(EventHandler<ExecuteRoutedEventArgs>), typeof(ControlBase));
		public static readonly RoutedEvent PreviewClickEvent = EventManager.RegisterRoutedEvent("PreviewClick", RoutingStrategy.Tunnel, typeof(EventHandler<ExecuteRoutedEventArgs>), typeof(ControlBase));

		public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(ControlBase), new FrameworkPropertyMetadata(null, (d, e) => ((ControlBase)d).OnCommandChanged((ICommand)e.OldValue, (ICommand)e.NewValue)));
		public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter", typeof(object), typeof(ControlBase), new FrameworkPropertyMetadata(null, (d, e) => ((ControlBase)d).UpdateCanExecute(), (d, value) => ((ControlBase)d).CoerceCommandParameter(d, value)));
		public static readonly DependencyProperty CommandTargetProperty = DependencyProperty.Register("CommandTarget", typeof(IInputElement), typeof(ControlBase), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty ContextProperty = RibbonControlService.ContextProperty.AddOwner(typeof(ControlBase), new FrameworkPropertyMetadata(ControlContext.None, (d, e) => ((ControlBase)d).OnContextChanged((ControlContext)e.OldValue, (ControlContext)e.NewValue)));
		public static readonly DependencyProperty ImageSourceLargeProperty = RibbonControlService.ImageSourceLargeProperty.AddOwner(typeof(ControlBase));
		public static readonly DependencyProperty ImageSourceSmallProperty = RibbonControlService.ImageSourceSmallProperty.AddOwner(typeof(ControlBase));
		public static readonly DependencyProperty LabelProperty = RibbonControlService.LabelProperty.AddOwner(typeof(ControlBase));
		public static readonly DependencyProperty ScreenTipDescriptionProperty = ScreenTipService.ScreenTipDescriptionProperty.AddOwner(typeof(ControlBase));
		public static readonly DependencyProperty ScreenTipHeaderProperty = ScreenTipService.ScreenTipHeaderProperty.AddOwner(typeof(ControlBase));
		public static readonly DependencyProperty ScreenTipImageSourceProperty = ScreenTipService.ScreenTipImageSourceProperty.AddOwner(typeof(ControlBase));
		public static readonly DependencyProperty VariantSizeProperty = RibbonControlService.VariantSizeProperty.AddOwner(typeof(ControlBase), new FrameworkPropertyMetadata(VariantSize.Large, (d, e) => ((ControlBase)d).OnVariantSizeChanged((VariantSize)e.OldValue, (VariantSize)e.NewValue)));

		static ControlBase() {
			EventManager.RegisterClassHandler(typeof(ControlBase), ScreenTipService.ScreenTipOpeningEvent, new RoutedEventHandler((sender, e) => ((ControlBase)sender).OnScreenTipOpening(e)));
		}

		/// <summary>Occurs when the control is clicked.</summary>
		public event EventHandler<ExecuteRoutedEventArgs> Click {
			add { this.AddHandler(ClickEvent, value); }
			remove { this.RemoveHandler(ClickEvent, value); }
		}

		public ICommand Command {
			get { return (ICommand)this.GetValue(CommandProperty); }
			set { this.SetValue(CommandProperty, value); }
		}

		public object CommandParameter {
			get { return this.GetValue(CommandParameterProperty); }
			set { this.SetValue(CommandParameterProperty, value); }
		}

		public IInputElement CommandTarget {
			get { return (IInputElement)this.GetValue(CommandTargetProperty); }
			set { this.SetValue(CommandTargetProperty, value); }
		}

		public ControlContext Context {
			get { return (ControlContext)this.GetValue(ContextProperty); }
			set { this.SetValue(ContextProperty, value); }
		}

		public ImageSource ImageSourceLarge {
			get { return (ImageSource)this.GetValue(ImageSourceLargeProperty); }
			set { this.SetValue(ImageSourceLargeProperty, value); }
		}

		public ImageSource ImageSourceSmall {
			get { return (ImageSource)this.GetValue(ImageSourceSmallProperty); }
			set { this.SetValue(ImageSourceSmallProperty, value); }
		}

		public string Label {
			get { return (string)this.GetValue(LabelProperty); }
			set { this.SetValue(LabelProperty, value); }
		}

		public object ScreenTipDescription {
			get { return this.GetValue(ScreenTipDescriptionProperty); }
			set { this.SetValue(ScreenTipDescriptionProperty, value); }
		}

		public object ScreenTipHeader {
			get { return this.GetValue(ScreenTipHeaderProperty); }
			set { this.SetValue(ScreenTipHeaderProperty, value); }
		}

		public ImageSource ScreenTipImageSource {
			get { return (ImageSource)this.GetValue(ScreenTipImageSourceProperty); }
			set { this.SetValue(ScreenTipImageSourceProperty, value); }
		}

		public VariantSize VariantSize {
			get { return (VariantSize)this.GetValue(VariantSizeProperty); }
			set { this.SetValue(VariantSizeProperty, value); }
		}

		/// <summary>Raises the preview click and, unless it was handled, the click.</summary>
		protected internal void RaiseClickEvent(ExecuteRoutedEventArgs e) {
			e.RoutedEvent = PreviewClickEvent;
			e.Source = this;
			this.OnPreviewClick(e);
			if (e.Handled)
				return;
			e.RoutedEvent = ClickEvent;
			this.OnClick(e);
		}

		internal void InvalidateCanExecute() {
			this.UpdateCanExecute();
		}

		protected virtual object CoerceCommandParameter(DependencyObject obj, object value) {
			return value;
		}

		/// <summary>Raises the click event and executes the command.</summary>
		protected virtual void OnClick(ExecuteRoutedEventArgs e) {
			this.RaiseEvent(e);
			RibbonCommand.__Execute(this);
		}

		protected virtual void OnCommandChanged(ICommand oldCommand, ICommand newCommand) {
			if (this.canExecuteChangedHandler == null)
				this.canExecuteChangedHandler = (sender, e) => this.UpdateCanExecute();
			if (oldCommand != null)
				oldCommand.CanExecuteChanged -= this.canExecuteChangedHandler;
			if (newCommand != null)
				newCommand.CanExecuteChanged += this.canExecuteChangedHandler;
			this.CoerceValue(CommandParameterProperty);
			this.UpdateCanExecute();
		}

		protected virtual void OnContextChanged(ControlContext oldContext, ControlContext newContext) {
		}

		/// <summary>Called when the key tip of the control is typed; returns whether the access was handled.</summary>
		protected virtual bool OnKeyTipAccessed(string keyTipAccessText) {
			return false;
		}

		protected virtual void OnPreviewClick(ExecuteRoutedEventArgs e) {
			this.RaiseEvent(e);
		}

		protected virtual void OnScreenTipOpening(RoutedEventArgs e) {
		}

		protected virtual void OnVariantSizeChanged(VariantSize oldVariantSize, VariantSize newVariantSize) {
		}

		/// <summary>Updates the control from whether its command can execute.</summary>
		protected virtual void UpdateCanExecute() {
		}
	}

	/// <summary>The base of the ribbon's items controls (groups, menus, galleries).</summary>
	public abstract class ItemsControlBase : ItemsControl, ICommandSource, IVariantControl, ILabelProvider, IManagedCommand, IScreenTipCommandSource {
		private EventHandler canExecuteChangedHandler;

		public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(ItemsControlBase), new FrameworkPropertyMetadata(null, (d, e) => ((ItemsControlBase)d).OnCommandChanged((ICommand)e.OldValue, (ICommand)e.NewValue)));
		public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter", typeof(object), typeof(ItemsControlBase), new FrameworkPropertyMetadata(null, (d, e) => ((ItemsControlBase)d).UpdateCanExecute(), (d, value) => ((ItemsControlBase)d).CoerceCommandParameter(d, value)));
		public static readonly DependencyProperty CommandTargetProperty = DependencyProperty.Register("CommandTarget", typeof(IInputElement), typeof(ItemsControlBase), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty ContextProperty = RibbonControlService.ContextProperty.AddOwner(typeof(ItemsControlBase));
		public static readonly DependencyProperty ImageSourceLargeProperty = RibbonControlService.ImageSourceLargeProperty.AddOwner(typeof(ItemsControlBase));
		public static readonly DependencyProperty ImageSourceSmallProperty = RibbonControlService.ImageSourceSmallProperty.AddOwner(typeof(ItemsControlBase));
		public static readonly DependencyProperty KeyTipAccessTextProperty = KeyTipService.AccessTextProperty.AddOwner(typeof(ItemsControlBase));
		public static readonly DependencyProperty LabelProperty = RibbonControlService.LabelProperty.AddOwner(typeof(ItemsControlBase));
		public static readonly DependencyProperty ScreenTipDescriptionProperty = ScreenTipService.ScreenTipDescriptionProperty.AddOwner(typeof(ItemsControlBase));
		public static readonly DependencyProperty ScreenTipHeaderProperty = ScreenTipService.ScreenTipHeaderProperty.AddOwner(typeof(ItemsControlBase));
		public static readonly DependencyProperty ScreenTipImageSourceProperty = ScreenTipService.ScreenTipImageSourceProperty.AddOwner(typeof(ItemsControlBase));
		public static readonly DependencyProperty VariantSizeProperty = RibbonControlService.VariantSizeProperty.AddOwner(typeof(ItemsControlBase), new FrameworkPropertyMetadata(VariantSize.Large));

		public ICommand Command {
			get { return (ICommand)this.GetValue(CommandProperty); }
			set { this.SetValue(CommandProperty, value); }
		}

		public object CommandParameter {
			get { return this.GetValue(CommandParameterProperty); }
			set { this.SetValue(CommandParameterProperty, value); }
		}

		public IInputElement CommandTarget {
			get { return (IInputElement)this.GetValue(CommandTargetProperty); }
			set { this.SetValue(CommandTargetProperty, value); }
		}

		public ControlContext Context {
			get { return (ControlContext)this.GetValue(ContextProperty); }
			set { this.SetValue(ContextProperty, value); }
		}

		public ImageSource ImageSourceLarge {
			get { return (ImageSource)this.GetValue(ImageSourceLargeProperty); }
			set { this.SetValue(ImageSourceLargeProperty, value); }
		}

		public ImageSource ImageSourceSmall {
			get { return (ImageSource)this.GetValue(ImageSourceSmallProperty); }
			set { this.SetValue(ImageSourceSmallProperty, value); }
		}

		public string KeyTipAccessText {
			get { return (string)this.GetValue(KeyTipAccessTextProperty); }
			set { this.SetValue(KeyTipAccessTextProperty, value); }
		}

		public string Label {
			get { return (string)this.GetValue(LabelProperty); }
			set { this.SetValue(LabelProperty, value); }
		}

		public object ScreenTipDescription {
			get { return this.GetValue(ScreenTipDescriptionProperty); }
			set { this.SetValue(ScreenTipDescriptionProperty, value); }
		}

		public object ScreenTipHeader {
			get { return this.GetValue(ScreenTipHeaderProperty); }
			set { this.SetValue(ScreenTipHeaderProperty, value); }
		}

		public ImageSource ScreenTipImageSource {
			get { return (ImageSource)this.GetValue(ScreenTipImageSourceProperty); }
			set { this.SetValue(ScreenTipImageSourceProperty, value); }
		}

		public VariantSize VariantSize {
			get { return (VariantSize)this.GetValue(VariantSizeProperty); }
			set { this.SetValue(VariantSizeProperty, value); }
		}

		/// <summary>Raises the click event and executes the command.</summary>
		protected internal void RaiseClickEvent(ExecuteRoutedEventArgs e) {
			e.RoutedEvent = ControlBase.ClickEvent;
			e.Source = this;
			this.OnClick(e);
		}

		internal void InvalidateCanExecute() {
			this.UpdateCanExecute();
		}

		protected virtual object CoerceCommandParameter(DependencyObject obj, object value) {
			return value;
		}

		protected virtual void OnClick(ExecuteRoutedEventArgs e) {
			this.RaiseEvent(e);
			RibbonCommand.__Execute(this);
		}

		protected virtual void OnCommandChanged(ICommand oldCommand, ICommand newCommand) {
			if (this.canExecuteChangedHandler == null)
				this.canExecuteChangedHandler = (sender, e) => this.UpdateCanExecute();
			if (oldCommand != null)
				oldCommand.CanExecuteChanged -= this.canExecuteChangedHandler;
			if (newCommand != null)
				newCommand.CanExecuteChanged += this.canExecuteChangedHandler;
			this.CoerceValue(CommandParameterProperty);
			this.UpdateCanExecute();
		}

		protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e) {
			if (e.NewItems != null)
				this.OnValidateItems(e.NewItems);
			base.OnItemsChanged(e);
		}

		/// <summary>Called when the key tip of the control is typed; returns whether the access was handled.</summary>
		protected virtual bool OnKeyTipAccessed(string keyTipAccessText) {
			return false;
		}

		/// <summary>Checks items added to the control; throws for items of a type it cannot hold.</summary>
		protected virtual void OnValidateItems(IList items) {
		}

		/// <summary>Updates the control from whether its command can execute.</summary>
		protected virtual void UpdateCanExecute() {
		}
	}

	/// <summary>The base of the ribbon's text boxes.</summary>
	public abstract class TextBoxBase : ControlBase {
		public static readonly DependencyProperty TextProperty = System.Windows.Controls.TextBox.TextProperty.AddOwner(typeof(TextBoxBase), new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

		public string Text {
			get { return (string)this.GetValue(TextProperty); }
			set { this.SetValue(TextProperty, value); }
		}

		public void SelectAll() {
			System.Windows.Controls.TextBox textBox = this.GetTemplateChild("PART_TextBox") as System.Windows.Controls.TextBox;
			if (textBox != null)
				textBox.SelectAll();
		}

		protected internal virtual void SetText(string text) {
			this.Text = text;
		}
	}

	/// <summary>The base of the ribbon's combo boxes.</summary>
	public abstract class ComboBoxBase : ComboBox {
		internal void SetText(string text) {
			this.Text = text;
		}
	}

	/// <summary>The round button that opens the application menu.</summary>
	public class ApplicationButton : ButtonBase {
		/// <summary>Handles a mouse press on the application menu's image of this button as a click.</summary>
		internal void HandleMouseDownFromMenu(MouseButtonEventArgs e, bool fromApplicationMenu) {
			e.Handled = true;
			this.RaiseClickEvent(new ExecuteRoutedEventArgs(ExecuteReason.Mouse));
		}
	}

	/// <summary>The items control that holds the groups of a tab.</summary>
	public class GroupPresenter : ItemsControl {
		internal void InvalidateVariants(bool force) {
			this.InvalidateMeasure();
		}
	}

	/// <summary>The scroll viewer of a popup, which remembers the constraint it was measured with.</summary>
	public class PopupScrollViewer : ScrollViewer {
		internal Size MeasureConstraint { get; private set; }

		protected override Size MeasureOverride(Size constraint) {
			this.MeasureConstraint = constraint;
			return base.MeasureOverride(constraint);
		}
	}

	/// <summary>The items presenter of a scrolling popup.</summary>
	public class ScrollViewerItemsPresenter : ItemsPresenter {
		/// <summary>Scrolls the popup's scroll viewer for a page key pressed in one of its children.</summary>
		internal static void HandleScrollKeyFromChild(FrameworkElement child, KeyEventArgs e) {
			ScrollViewer scrollViewer = VisualTreeHelperExtended.GetAncestor(child, typeof(ScrollViewer)) as ScrollViewer;
			if ((scrollViewer == null) || e.Handled)
				return;
			if (e.Key == Key.PageUp)
				scrollViewer.PageUp();
			else if (e.Key == Key.PageDown)
				scrollViewer.PageDown();
			else
				return;
			e.Handled = true;
		}
	}

	/// <summary>The text of a ribbon window's title bar.</summary>
	public class RibbonWindowTitleBarText : TextBlock {
		/// <summary>Gets the size the text takes without clipping.</summary>
		internal Size IdealSize {
			get {
				FormattedText text = new FormattedText(this.Text ?? string.Empty, CultureInfo.CurrentCulture, this.FlowDirection, new Typeface(this.FontFamily, this.FontStyle, this.FontWeight, this.FontStretch), this.FontSize, Brushes.Black);
				return new Size(text.Width, text.Height);
			}
		}
	}
}
