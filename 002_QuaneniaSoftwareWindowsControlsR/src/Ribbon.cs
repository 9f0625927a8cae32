// The Ribbon control and the types of its namespace that the ribbon's code and the SolbeLia views use;
// the ribbon's source lacks them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Automation.Peers;
using QuaneniaSoftware.Windows.Controls.Ribbon.Collections;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon {

	/// <summary>Where the quick access toolbar is shown.</summary>
	public enum QuickAccessToolBarLocation {
		Above,
		Below,
	}

	/// <summary>What caused a control to execute.</summary>
	public enum ExecuteReason {
		Unknown,
		Mouse,
		Keyboard,
		KeyTip,
		LostKeyboardFocus,
	}

	/// <summary>Event data for the click of a ribbon control.</summary>
	public class ExecuteRoutedEventArgs : RoutedEventArgs {
		public ExecuteRoutedEventArgs(ExecuteReason reason) {
			this.Reason = reason;
		}

		public ExecuteReason Reason { get; private set; }
	}

	/// <summary>The recently opened documents that a <see cref="RecentDocumentMenu"/> lists, most recent first.</summary>
	public class RecentDocumentManager {
		private readonly ObservableCollection<Uri> documents = new ObservableCollection<Uri>();

		public ObservableCollection<Uri> Documents {
			get { return this.documents; }
		}

		/// <summary>Moves the document to the top of the list, adding it if it is not there.</summary>
		public void NotifyDocumentOpened(Uri location) {
			if (location == null)
				throw new ArgumentNullException("location");
			this.documents.Remove(location);
			this.documents.Insert(0, location);
		}

		/// <summary>Returns the list as text, one document URI per line.</summary>
		public string Serialize() {
			return string.Join("\n", this.documents.Select(uri => uri.OriginalString));
		}

		/// <summary>Replaces the list with the documents of text made by <see cref="Serialize"/>.</summary>
		public void Deserialize(string data) {
			this.documents.Clear();
			foreach (string line in (data ?? string.Empty).Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries))
				this.documents.Add(new Uri(line.Trim(), UriKind.RelativeOrAbsolute));
		}
	}

	/// <summary>Represents a ribbon: tabs of groups of commands, an application menu and a quick access toolbar.</summary>
	[ContentProperty("Tabs")]
	public class Ribbon : Control, ILogicalParent {
		private const string QuickAccessToolBarAboveName = "PART_QuickAccessToolBarAbove";

		private static bool? systemHasSegoeUIFont;
		private readonly RibbonControlCollection<Tab> tabs;
		private readonly ObservableCollection<ContextualTabGroup> contextualTabGroups = new ObservableCollection<ContextualTabGroup>();
		private readonly DeferrableObservableCollection<UIElement> quickAccessToolBarItems = new DeferrableObservableCollection<UIElement>();
		private readonly Collection<UIElement> quickAccessToolBarCommonItems = new Collection<UIElement>();
		private readonly Collection<UIElement> tabPanelItems = new Collection<UIElement>();

		private static readonly DependencyProperty ShouldCloseMenusOnGuideModeChangeProperty = DependencyProperty.RegisterAttached("ShouldCloseMenusOnGuideModeChange", typeof(bool), typeof(Ribbon), new FrameworkPropertyMetadata(true));

		public static readonly DependencyProperty ApplicationMenuProperty = DependencyProperty.Register("ApplicationMenu", typeof(ApplicationMenu), typeof(Ribbon), new FrameworkPropertyMetadata(null, OnApplicationMenuPropertyChanged));
		public static readonly DependencyProperty IsApplicationButtonVisibleProperty = DependencyProperty.Register("IsApplicationButtonVisible", typeof(bool), typeof(Ribbon), new FrameworkPropertyMetadata(true));
		public static readonly DependencyProperty IsCollapsedProperty = DependencyProperty.Register("IsCollapsed", typeof(bool), typeof(Ribbon), new FrameworkPropertyMetadata(false, OnTitleBarLayoutPropertyChanged));
		public static readonly DependencyProperty IsMinimizedProperty = DependencyProperty.Register("IsMinimized", typeof(bool), typeof(Ribbon), new FrameworkPropertyMetadata(false));
		public static readonly DependencyProperty IsMinimizedPopupOpenProperty = DependencyProperty.Register("IsMinimizedPopupOpen", typeof(bool), typeof(Ribbon), new FrameworkPropertyMetadata(false));
		public static readonly DependencyProperty QuickAccessToolBarLocationProperty = DependencyProperty.Register("QuickAccessToolBarLocation", typeof(QuickAccessToolBarLocation), typeof(Ribbon), new FrameworkPropertyMetadata(QuickAccessToolBarLocation.Above, OnTitleBarLayoutPropertyChanged));
		public static readonly DependencyProperty SelectedTabProperty = DependencyProperty.Register("SelectedTab", typeof(Tab), typeof(Ribbon), new FrameworkPropertyMetadata(null, OnSelectedTabPropertyChanged));

		/// <summary>Occurs when the hosting window should arrange its title bar again.</summary>
		public event RoutedEventHandler TitleBarArrangeRequested;

		static Ribbon() {
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(Ribbon), new FrameworkPropertyMetadata(typeof(Ribbon)));
		}

		public Ribbon() {
			this.tabs = new RibbonControlCollection<Tab>(this, ControlContext.None);
			this.tabs.CollectionChanged += (sender, e) => this.OnTabVisibilityChanged();
			this.Loaded += (sender, e) => {
				RibbonWindow window = VisualTreeHelperExtended.GetAncestor(this, typeof(RibbonWindow)) as RibbonWindow;
				if (window != null)
					window.Ribbon = this;
			};
			this.PreviewMouseMove += (sender, e) => ScreenTipService.Current.ProcessMouseMove(e);
			this.PreviewKeyDown += (sender, e) => ScreenTipService.Current.ProcessKeyDown(e);
		}

		void ILogicalParent.AddLogicalChild(object child) { this.AddLogicalChild(child); }

		void ILogicalParent.RemoveLogicalChild(object child) { this.RemoveLogicalChild(child); }

		#region Public properties

		public ApplicationMenu ApplicationMenu {
			get { return (ApplicationMenu)this.GetValue(ApplicationMenuProperty); }
			set { this.SetValue(ApplicationMenuProperty, value); }
		}

		public ObservableCollection<ContextualTabGroup> ContextualTabGroups {
			get { return this.contextualTabGroups; }
		}

		public bool IsApplicationButtonVisible {
			get { return (bool)this.GetValue(IsApplicationButtonVisibleProperty); }
			set { this.SetValue(IsApplicationButtonVisibleProperty, value); }
		}

		public bool IsCollapsed {
			get { return (bool)this.GetValue(IsCollapsedProperty); }
			set { this.SetValue(IsCollapsedProperty, value); }
		}

		public bool IsGlassActive { get; internal set; }

		public bool IsMinimized {
			get { return (bool)this.GetValue(IsMinimizedProperty); }
			set { this.SetValue(IsMinimizedProperty, value); }
		}

		public bool IsMinimizedPopupOpen {
			get { return (bool)this.GetValue(IsMinimizedPopupOpenProperty); }
			set { this.SetValue(IsMinimizedPopupOpenProperty, value); }
		}

		public bool IsRibbonWindowMaximized { get; internal set; }

		public bool IsWindowActive { get; internal set; }

		public Collection<UIElement> QuickAccessToolBarCommonItems {
			get { return this.quickAccessToolBarCommonItems; }
		}

		public DeferrableObservableCollection<UIElement> QuickAccessToolBarItems {
			get { return this.quickAccessToolBarItems; }
		}

		public QuickAccessToolBarLocation QuickAccessToolBarLocation {
			get { return (QuickAccessToolBarLocation)this.GetValue(QuickAccessToolBarLocationProperty); }
			set { this.SetValue(QuickAccessToolBarLocationProperty, value); }
		}

		public Tab SelectedTab {
			get { return (Tab)this.GetValue(SelectedTabProperty); }
			set { this.SetValue(SelectedTabProperty, value); }
		}

		public Collection<UIElement> TabPanelItems {
			get { return this.tabPanelItems; }
		}

		public RibbonControlCollection<Tab> Tabs {
			get { return this.tabs; }
		}

		#endregion

		#region Internal members

		/// <summary>Gets the visible tabs and the tabs of the active contextual tab groups.</summary>
		internal IList<Tab> ActiveTabs {
			get {
				List<Tab> result = this.tabs.Where(tab => tab.Visibility != Visibility.Collapsed).ToList();
				foreach (ContextualTabGroup group in this.contextualTabGroups.Where(group => group.IsActive))
					result.AddRange(group.Items.OfType<Tab>().Where(tab => tab.Visibility != Visibility.Collapsed));
				return result;
			}
		}

		/// <summary>Gets the left (X) and right (Y) edges of the first active contextual tab group.</summary>
		internal Point ContextualTabGroupLocation {
			get {
				ContextualTabGroup group = this.contextualTabGroups.FirstOrDefault(item => item.IsActive && item.IsVisible);
				if ((group == null) || (!group.IsDescendantOf(this)))
					return new Point(this.ActualWidth, this.ActualWidth);
				Rect bounds = group.TransformToAncestor(this).TransformBounds(new Rect(group.RenderSize));
				return new Point(bounds.Left, bounds.Right);
			}
		}

		internal bool IsBindingTabs { get; set; }

		internal bool IsSelectingTab { get; private set; }

		internal QuickAccessToolBar QatAbove {
			get { return this.GetTemplateChild(QuickAccessToolBarAboveName) as QuickAccessToolBar; }
		}

		/// <summary>Selects the first active tab when the selected tab is gone or hidden.</summary>
		internal void OnTabVisibilityChanged() {
			IList<Tab> activeTabs = this.ActiveTabs;
			if ((this.SelectedTab == null) || (!activeTabs.Contains(this.SelectedTab)))
				this.SelectedTab = activeTabs.FirstOrDefault();
			this.SetTabGroupLayoutDirty(true);
		}

		internal void SetTabGroupLayoutDirty(bool arrangeTitleBar) {
			this.InvalidateMeasure();
			if (arrangeTitleBar)
				this.UpdateHeaderOffset(false);
		}

		internal void UpdateGlassLayout() {
			this.InvalidateMeasure();
			this.InvalidateArrange();
		}

		internal void UpdateHeaderOffset(bool force) {
			this.TitleBarArrangeRequested?.Invoke(this, new RoutedEventArgs());
		}

		#endregion

		#region Static members

		/// <summary>Gets whether the system has the Segoe UI font.</summary>
		public static bool SystemHasSegoeUIFont {
			get {
				if (!systemHasSegoeUIFont.HasValue)
					systemHasSegoeUIFont = Fonts.SystemFontFamilies.Any(family => family.Source == "Segoe UI");
				return systemHasSegoeUIFont.Value;
			}
		}

		/// <summary>Closes the popup that holds the element.</summary>
		internal static void CloseParentPopupFromChild(DependencyObject child, bool focusOwner) {
			IPopupControl popupControl = PopupControlService.FindOwningPopup(child) as IPopupControl;
			if ((popupControl == null) || (!popupControl.IsPopupOpen))
				return;
			popupControl.PopupCloseReason = PopupCloseReason.ControlClick;
			popupControl.IsPopupOpen = false;
			if (focusOwner)
				((UIElement)popupControl).Focus();
		}

		/// <summary>Closes the quick access toolbar popup that holds the element.</summary>
		internal static void CloseMergedQuickAccessPopups(DependencyObject child, bool focusOwner) {
			CloseParentPopupFromChild(child, focusOwner);
		}

		/// <summary>Brings a minimized ribbon into view when the element executes from the keyboard.</summary>
		internal static void OnAutoExecute(DependencyObject element, bool isKeyTip) {
			Ribbon ribbon = VisualTreeHelperExtended.GetAncestor(element, typeof(Ribbon)) as Ribbon;
			if ((ribbon != null) && ribbon.IsMinimized)
				ribbon.IsMinimizedPopupOpen = true;
		}

		/// <summary>Sets a property value unless the element already has it.</summary>
		internal static void SetPropertyValue(DependencyObject obj, DependencyProperty property, object value) {
			if (!Equals(obj.GetValue(property), value))
				obj.SetValue(property, value);
		}

		internal static void SetValue(DependencyObject obj, DependencyProperty property, object value) {
			SetPropertyValue(obj, property, value);
		}

		internal static void SetShouldCloseMenusOnGuideModeChange(DependencyObject obj, bool value) {
			obj.SetValue(ShouldCloseMenusOnGuideModeChangeProperty, value);
		}

		private static void OnApplicationMenuPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			Ribbon ribbon = (Ribbon)d;
			if (e.OldValue != null)
				ribbon.RemoveLogicalChild(e.OldValue);
			if (e.NewValue != null)
				ribbon.AddLogicalChild(e.NewValue);
		}

		private static void OnSelectedTabPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			Ribbon ribbon = (Ribbon)d;
			ribbon.IsSelectingTab = true;
			try {
				if (e.OldValue != null)
					((Tab)e.OldValue).IsSelected = false;
				if (e.NewValue != null)
					((Tab)e.NewValue).IsSelected = true;
			}
			finally {
				ribbon.IsSelectingTab = false;
			}
		}

		private static void OnTitleBarLayoutPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			((Ribbon)d).UpdateHeaderOffset(false);
		}

		#endregion

		protected override IEnumerator LogicalChildren {
			get {
				List<object> children = new List<object>(this.tabs);
				if (this.ApplicationMenu != null)
					children.Add(this.ApplicationMenu);
				return children.GetEnumerator();
			}
		}

		protected override AutomationPeer OnCreateAutomationPeer() {
			return new RibbonAutomationPeer(this);
		}
	}
}
