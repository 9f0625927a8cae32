// Controls and enumerations of the QuaneniaSoftware.Windows.Controls.Ribbon.Controls namespace that the
// ribbon's code and the SolbeLia views use; the ribbon's source lacks them.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls {

	/// <summary>The size at which a control is shown, from smallest to largest.</summary>
	public enum VariantSize {
		Collapsed,
		Small,
		Medium,
		Large,
	}

	/// <summary>Where a control is placed.</summary>
	public enum ControlContext {
		None,
		ApplicationMenuFooterButton,
		MenuItem,
		QuickAccessToolBarCustomizeButton,
		QuickAccessToolBarOverflowButton,
		RibbonTabGroup,
		RibbonTabGroupItem,
		RibbonTabGroupRowPanelItem,
		RibbonTabGroupStackPanelItem,
		StatusBarItem,
	}

	/// <summary>How a <see cref="StackPanel"/> sizes its items for its own variant size.</summary>
	public enum StackPanelItemVariantBehavior {
		Default,
		AlwaysLarge,
		AlwaysMedium,
		AlwaysSmall,
		ForceIconicSmall,
		LargeThenMediumWhenMedium,
		LargeThenMediumWhenSmall,
		LargeThenSmallWhenMedium,
		LargeThenSmallWhenSmall,
		MediumThenSmallWhenMedium,
		MediumThenSmallWhenSmall,
	}

	/// <summary>How a <see cref="StackPanel"/> with fewer than three items places its rows.</summary>
	public enum StackPanelRowAlignment {
		Top,
	}

	/// <summary>A control that reports a label.</summary>
	internal interface ILabelProvider {
		string Label { get; }
	}

	/// <summary>An items control that reports the label of its command.</summary>
	internal interface IManagedCommand {
		string Label { get; }
	}

	/// <summary>A size that a <see cref="Group"/> may take, with its priority.</summary>
	public class GroupVariant {
		public GroupVariant() : this(0, VariantSize.Large) {
		}

		public GroupVariant(int priority, VariantSize size) {
			this.Priority = priority;
			this.Size = size;
		}

		public int Priority { get; set; }
		public VariantSize Size { get; set; }
		public int StepCount { get; set; }

		internal class PriorityComparer : IComparer<GroupVariant> {
			public int Compare(GroupVariant x, GroupVariant y) {
				return x.Priority.CompareTo(y.Priority);
			}
		}
	}

	public class GroupVariantCollection : Collection<GroupVariant> {
	}

	/// <summary>A group of buttons shown side by side.</summary>
	public class ButtonGroup : ItemsControlBase {
	}

	/// <summary>A group of contextual tabs shown only while it is active.</summary>
	public class ContextualTabGroup : ItemsControl {
		public static readonly DependencyProperty IsActiveProperty = DependencyProperty.Register("IsActive", typeof(bool), typeof(ContextualTabGroup), new FrameworkPropertyMetadata(false));
		public static readonly DependencyProperty LabelProperty = DependencyProperty.Register("Label", typeof(string), typeof(ContextualTabGroup), new FrameworkPropertyMetadata(null));

		public bool IsActive {
			get { return (bool)this.GetValue(IsActiveProperty); }
			set { this.SetValue(IsActiveProperty, value); }
		}

		public string Label {
			get { return (string)this.GetValue(LabelProperty); }
			set { this.SetValue(LabelProperty, value); }
		}

		/// <summary>Gets the width added to each tab so that the tabs span the group's label.</summary>
		internal double TabAdditionalPadding {
			get {
				int count = this.Items.OfType<Tab>().Count(tab => tab.Visibility != Visibility.Collapsed);
				if ((count == 0) || (this.Label == null))
					return 0;
				double tabsWidth = this.Items.OfType<Tab>().Where(tab => tab.Visibility != Visibility.Collapsed).Sum(tab => tab.IdealMaxWidth);
				FormattedText text = new FormattedText(this.Label, System.Globalization.CultureInfo.CurrentCulture, this.FlowDirection, new Typeface(this.FontFamily, this.FontStyle, this.FontWeight, this.FontStretch), this.FontSize, Brushes.Black);
				return Math.Max(0, (text.Width + 2 * Tab.LabelMarginMax - tabsWidth) / count);
			}
		}
	}

	/// <summary>A menu of ribbon controls.</summary>
	public class Menu : ItemsControl {
		public static readonly DependencyProperty IsMenuItemInputGestureTextVisibleProperty = DependencyProperty.RegisterAttached("IsMenuItemInputGestureTextVisible", typeof(bool), typeof(Menu), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.Inherits));

		public static bool GetIsMenuItemInputGestureTextVisible(DependencyObject obj) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			return (bool)obj.GetValue(IsMenuItemInputGestureTextVisibleProperty);
		}

		public static void SetIsMenuItemInputGestureTextVisible(DependencyObject obj, bool value) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			obj.SetValue(IsMenuItemInputGestureTextVisibleProperty, value);
		}
	}

	/// <summary>A small toolbar shown above a selection or a context menu.</summary>
	public class MiniToolBar : ItemsControl {
		public static readonly DependencyProperty InitialOpacityProperty = DependencyProperty.Register("InitialOpacity", typeof(double), typeof(MiniToolBar), new FrameworkPropertyMetadata(0.5));

		public double InitialOpacity {
			get { return (double)this.GetValue(InitialOpacityProperty); }
			set { this.SetValue(InitialOpacityProperty, value); }
		}
	}

	/// <summary>A button that opens a popup.</summary>
	public class PopupButton : ButtonBase, IPopupControl {
		public static readonly DependencyProperty IsPopupOpenProperty = PopupControlService.IsPopupOpenProperty.AddOwner(typeof(PopupButton), new FrameworkPropertyMetadata(false));
		public static readonly DependencyProperty PopupContentProperty = DependencyProperty.Register("PopupContent", typeof(object), typeof(PopupButton), new FrameworkPropertyMetadata(null));

		public bool IsPopupOpen {
			get { return (bool)this.GetValue(IsPopupOpenProperty); }
			set { this.SetValue(IsPopupOpenProperty, value); }
		}

		public object PopupContent {
			get { return this.GetValue(PopupContentProperty); }
			set { this.SetValue(PopupContentProperty, value); }
		}

		protected override void OnClick(ExecuteRoutedEventArgs e) {
			this.IsPopupOpen = !this.IsPopupOpen;
			base.OnClick(e);
		}

		/// <summary>Raises the popup opening event; returns whether the popup may open.</summary>
		protected virtual bool OnPopupOpening() {
			CancelRoutedEventArgs e = new CancelRoutedEventArgs(PopupControlService.PopupOpeningEvent, this);
			this.RaiseEvent(e);
			return !e.Cancel;
		}

		bool IPopupControl.IsPopupOpen { get { return this.IsPopupOpen; } set { this.IsPopupOpen = value; } }
		bool IPopupControl.PerformingExternalPopupOpen { get; set; }
		PopupCloseReason IPopupControl.PopupCloseReason { get; set; }
		bool IPopupControl.PopupClosedEventHandled { get; set; }
		bool IPopupControl.PopupOpeningEventHandled { get; set; }
		System.Windows.Controls.Primitives.Popup IPopupControl.PopupPart { get { return this.GetTemplateChild("PART_Popup") as System.Windows.Controls.Primitives.Popup; } }
		System.Windows.Controls.Primitives.Thumb IPopupControl.ResizeGrip { get { return this.GetTemplateChild("PART_ResizeGrip") as System.Windows.Controls.Primitives.Thumb; } }
		bool IPopupControl.OnPopupOpening() { return this.OnPopupOpening(); }
		void IPopupControl.OnPopupOpened() { this.RaiseEvent(new RoutedEventArgs(PopupControlService.PopupOpenedEvent, this)); }
		void IPopupControl.OnPopupClosed() { this.RaiseEvent(new RoutedEventArgs(PopupControlService.PopupClosedEvent, this)); }
	}

	/// <summary>A button with a part that executes and a part that opens a popup.</summary>
	public class SplitButton : ButtonBase {
		public static readonly DependencyProperty IsPopupButtonEnabledProperty = DependencyProperty.Register("IsPopupButtonEnabled", typeof(bool), typeof(SplitButton), new FrameworkPropertyMetadata(true));
		public static readonly DependencyProperty IsPopupOpenProperty = PopupControlService.IsPopupOpenProperty.AddOwner(typeof(SplitButton), new FrameworkPropertyMetadata(false));

		public bool IsPopupButtonEnabled {
			get { return (bool)this.GetValue(IsPopupButtonEnabledProperty); }
			set { this.SetValue(IsPopupButtonEnabledProperty, value); }
		}

		public bool IsPopupOpen {
			get { return (bool)this.GetValue(IsPopupOpenProperty); }
			set { this.SetValue(IsPopupOpenProperty, value); }
		}
	}

	/// <summary>A gallery in a popup whose items can be filtered by category.</summary>
	public class PopupGallery : GalleryBase {
		public static readonly DependencyProperty CategoryProperty = DependencyProperty.RegisterAttached("Category", typeof(string), typeof(PopupGallery), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty FilterCategoryProperty = DependencyProperty.Register("FilterCategory", typeof(string), typeof(PopupGallery), new FrameworkPropertyMetadata(null, (d, e) => ((PopupGallery)d).Items.Filter = (e.NewValue == null ? null : new Predicate<object>(item => (item is DependencyObject) && (GetCategory((DependencyObject)item) == (string)e.NewValue)))));

		public PopupGallery() {
			this.CommandBindings.Add(new CommandBinding(RibbonCommands.ApplyFilter, (sender, e) => this.FilterCategory = e.Parameter as string));
		}

		public string FilterCategory {
			get { return (string)this.GetValue(FilterCategoryProperty); }
			set { this.SetValue(FilterCategoryProperty, value); }
		}

		/// <summary>Gets whether the gallery fills its items from categories of its own.</summary>
		public bool IsCategorized {
			get { return false; }
		}

		public static string GetCategory(DependencyObject obj) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			return (string)obj.GetValue(CategoryProperty);
		}

		public static void SetCategory(DependencyObject obj, string value) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			obj.SetValue(CategoryProperty, value);
		}

		/// <summary>Returns the filters: all items (null), then each item category.</summary>
		public IList<string> GetFilters() {
			List<string> filters = new List<string> { null };
			filters.AddRange(this.Items.SourceCollection.OfType<DependencyObject>().Select(GetCategory).Where(category => category != null).Distinct());
			return filters;
		}
	}

	/// <summary>A gallery shown in a ribbon group, whose column count follows the group's size.</summary>
	public class RibbonGallery : GalleryBase {
		public static readonly DependencyProperty CanAutoSizeProperty = DependencyProperty.Register("CanAutoSize", typeof(bool), typeof(RibbonGallery), new FrameworkPropertyMetadata(false));
		public static readonly DependencyProperty ColumnCountProperty = DependencyProperty.Register("ColumnCount", typeof(int), typeof(RibbonGallery), new FrameworkPropertyMetadata(3, FrameworkPropertyMetadataOptions.AffectsMeasure));
		public static readonly DependencyProperty LargeVariantColumnCountProperty = DependencyProperty.Register("LargeVariantColumnCount", typeof(int), typeof(RibbonGallery), new FrameworkPropertyMetadata(3));
		public static readonly DependencyProperty MediumVariantColumnCountProperty = DependencyProperty.Register("MediumVariantColumnCount", typeof(int), typeof(RibbonGallery), new FrameworkPropertyMetadata(3));

		public bool CanAutoSize {
			get { return (bool)this.GetValue(CanAutoSizeProperty); }
			set { this.SetValue(CanAutoSizeProperty, value); }
		}

		public int ColumnCount {
			get { return (int)this.GetValue(ColumnCountProperty); }
			set { this.SetValue(ColumnCountProperty, value); }
		}

		public int LargeVariantColumnCount {
			get { return (int)this.GetValue(LargeVariantColumnCountProperty); }
			set { this.SetValue(LargeVariantColumnCountProperty, value); }
		}

		public int MediumVariantColumnCount {
			get { return (int)this.GetValue(MediumVariantColumnCountProperty); }
			set { this.SetValue(MediumVariantColumnCountProperty, value); }
		}
	}

	/// <summary>The list of recent documents shown in the application menu.</summary>
	public class RecentDocumentMenu : ItemsControl {
		private readonly RecentDocumentManager manager = new RecentDocumentManager();

		public RecentDocumentMenu() {
			this.ItemsSource = this.manager.Documents;
		}

		public RecentDocumentManager Manager {
			get { return this.manager; }
		}
	}

	/// <summary>A panel that lays out its items in rows.</summary>
	public class RowPanel : System.Windows.Controls.StackPanel, IVariantControl {
		public static readonly DependencyProperty ContextProperty = RibbonControlService.ContextProperty.AddOwner(typeof(RowPanel));
		public static readonly DependencyProperty VariantSizeProperty = RibbonControlService.VariantSizeProperty.AddOwner(typeof(RowPanel));

		public ControlContext Context {
			get { return (ControlContext)this.GetValue(ContextProperty); }
			set { this.SetValue(ContextProperty, value); }
		}

		public VariantSize VariantSize {
			get { return (VariantSize)this.GetValue(VariantSizeProperty); }
			set { this.SetValue(VariantSizeProperty, value); }
		}
	}

	/// <summary>A rich tooltip with header, image, description, keyboard shortcut and footer.</summary>
	public class ScreenTip : ToolTip {
		public object Description { get; set; }
		public object Footer { get; set; }
		public object Header { get; set; }
		public Uri HelpUri { get; set; }
		public ImageSource ImageSource { get; set; }
		public string KeyboardShortcut { get; set; }
		public UIElement OwnerElement { get; set; }
	}
}
