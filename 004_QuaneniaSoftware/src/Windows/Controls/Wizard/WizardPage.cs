/*
 * Represents one page of a wizard: a content control that carries its own caption, description,
 * header image and title, plus optional per-page overrides for the Back, Cancel, Finish, Help and
 * Next buttons. Nullable "Visible" overrides are resolved into read-only Visibility properties by
 * UpdateVisibilityProperties, which falls back to the owning Wizard's settings when an override is
 * null. Changing an "Enabled" override asks the command manager to re-query commands. NextPage and
 * PreviousPage hold a link as a WizardPage, a string or an int, with numeric strings coerced to
 * int. The owning Wizard is found through the items-control container relationship, and page
 * events are direct routed events raised through the protected On* methods.
 */
namespace QuaneniaSoftware.Windows.Controls.Wizard
{
	using QuaneniaSoftware.Windows.Controls.Wizard.Automation.Peers;
	using System;
	using System.ComponentModel;
	using System.Windows;
	using System.Windows.Automation.Peers;
	using System.Windows.Controls;
	using System.Windows.Input;
	using System.Windows.Media;

	/// <summary>
	/// DefaultEvent tells designers which event to wire on a double-click. TemplatePart tells
	/// template authors that an element named PART_Header, of type Panel, is expected; the Header
	/// property looks it up.
	/// </summary>
	[DefaultEvent("IsSelectedChanged")]
	[TemplatePart(Name = "PART_Header", Type = typeof(Panel))]
	public class WizardPage : ContentControl
	{		
		
		// Fields
		private const string HeaderPartName = "PART_Header";
		/// <summary>
		/// Every event is registered with Direct routing, so it does not bubble or tunnel and only
		/// handlers attached to this page are invoked. Cancel, Finish and Help use plain
		/// RoutedEventHandler.
		/// </summary>
		public static readonly RoutedEvent CancelEvent = EventManager.RegisterRoutedEvent("Cancel", RoutingStrategy.Direct, typeof(RoutedEventHandler), typeof(WizardPage));
		public static readonly RoutedEvent FinishEvent = EventManager.RegisterRoutedEvent("Finish", RoutingStrategy.Direct, typeof(RoutedEventHandler), typeof(WizardPage));
		public static readonly RoutedEvent HelpEvent = EventManager.RegisterRoutedEvent("Help", RoutingStrategy.Direct, typeof(RoutedEventHandler), typeof(WizardPage));
		/// <summary>
		/// The four selection events use EventHandler&lt;WizardSelectedPageChangeEventArgs&gt; as
		/// their handler type. Handlers therefore receive that argument type, and the On* methods
		/// that raise them must pass an instance of it.
		/// </summary>
		public static readonly RoutedEvent SelectedEvent = EventManager.RegisterRoutedEvent("Selected", RoutingStrategy.Direct, typeof(EventHandler<WizardSelectedPageChangeEventArgs>), typeof(WizardPage));
		public static readonly RoutedEvent SelectingEvent = EventManager.RegisterRoutedEvent("Selecting", RoutingStrategy.Direct, typeof(EventHandler<WizardSelectedPageChangeEventArgs>), typeof(WizardPage));
		public static readonly RoutedEvent UnselectedEvent = EventManager.RegisterRoutedEvent("Unselected", RoutingStrategy.Direct, typeof(EventHandler<WizardSelectedPageChangeEventArgs>), typeof(WizardPage));
		public static readonly RoutedEvent UnselectingEvent = EventManager.RegisterRoutedEvent("Unselecting", RoutingStrategy.Direct, typeof(EventHandler<WizardSelectedPageChangeEventArgs>), typeof(WizardPage));
		/// <summary>
		/// The five Visibility properties are registered read-only, so only code holding these
		/// private keys can set them, and here that is UpdateVisibilityProperties. Each starts as
		/// Visible and keeps that value until the first update.
		/// </summary>
		private static readonly DependencyPropertyKey BackButtonVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("BackButtonVisibility", typeof(Visibility), typeof(WizardPage), new FrameworkPropertyMetadata(Visibility.Visible));
		private static readonly DependencyPropertyKey CancelButtonVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("CancelButtonVisibility", typeof(Visibility), typeof(WizardPage), new FrameworkPropertyMetadata(Visibility.Visible));
		private static readonly DependencyPropertyKey FinishButtonVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("FinishButtonVisibility", typeof(Visibility), typeof(WizardPage), new FrameworkPropertyMetadata(Visibility.Visible));
		private static readonly DependencyPropertyKey HelpButtonVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("HelpButtonVisibility", typeof(Visibility), typeof(WizardPage), new FrameworkPropertyMetadata(Visibility.Visible));
		private static readonly DependencyPropertyKey NextButtonVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("NextButtonVisibility", typeof(Visibility), typeof(WizardPage), new FrameworkPropertyMetadata(Visibility.Visible));
		/// <summary>
		/// The Enabled overrides are tri-state with a default of null. Each change runs
		/// OnButtonEnabledPropertyChanged.
		/// </summary>
		public static readonly DependencyProperty BackButtonEnabledProperty = DependencyProperty.Register("BackButtonEnabled", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonEnabledPropertyChanged)));
		/// <summary>
		/// The public read-only DependencyProperty is exposed from the key so that templates can
		/// bind to BackButtonVisibility without being able to set it.
		/// </summary>
		public static readonly DependencyProperty BackButtonVisibilityProperty = BackButtonVisibilityPropertyKey.DependencyProperty;
		/// <summary>
		/// The Visible overrides are also tri-state: true or false forces the button's visibility
		/// on this page, and null defers to the matching Wizard property. Each change runs
		/// OnButtonVisiblePropertyChanged, which recomputes the Visibility properties.
		/// </summary>
		public static readonly DependencyProperty BackButtonVisibleProperty = DependencyProperty.Register("BackButtonVisible", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonVisiblePropertyChanged)));
		public static readonly DependencyProperty CancelButtonEnabledProperty = DependencyProperty.Register("CancelButtonEnabled", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonEnabledPropertyChanged)));
		public static readonly DependencyProperty CancelButtonVisibilityProperty = CancelButtonVisibilityPropertyKey.DependencyProperty;
		public static readonly DependencyProperty CancelButtonVisibleProperty = DependencyProperty.Register("CancelButtonVisible", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonVisiblePropertyChanged)));
		/// <summary>
		/// Caption and Description default to an empty string and invalidate measure, because their
		/// text can change the header's size.
		/// </summary>
		public static readonly DependencyProperty CaptionProperty = DependencyProperty.Register("Caption", typeof(string), typeof(WizardPage), new FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.AffectsMeasure));
		public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register("Description", typeof(string), typeof(WizardPage), new FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.AffectsMeasure));
		public static readonly DependencyProperty FinishButtonEnabledProperty = DependencyProperty.Register("FinishButtonEnabled", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonEnabledPropertyChanged)));
		public static readonly DependencyProperty FinishButtonVisibilityProperty = FinishButtonVisibilityPropertyKey.DependencyProperty;
		public static readonly DependencyProperty FinishButtonVisibleProperty = DependencyProperty.Register("FinishButtonVisible", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonVisiblePropertyChanged)));
		/// <summary>
		/// The header background defaults to the system window brush and only triggers a re-render
		/// when it changes.
		/// </summary>
		public static readonly DependencyProperty HeaderBackgroundProperty = DependencyProperty.Register("HeaderBackground", typeof(Brush), typeof(WizardPage), new FrameworkPropertyMetadata(SystemColors.WindowBrush, FrameworkPropertyMetadataOptions.AffectsRender));
		public static readonly DependencyProperty HeaderImageProperty = DependencyProperty.Register("HeaderImage", typeof(ImageSource), typeof(WizardPage), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsMeasure));
		public static readonly DependencyProperty HelpButtonEnabledProperty = DependencyProperty.Register("HelpButtonEnabled", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonEnabledPropertyChanged)));
		public static readonly DependencyProperty HelpButtonVisibilityProperty = HelpButtonVisibilityPropertyKey.DependencyProperty;
		public static readonly DependencyProperty HelpButtonVisibleProperty = DependencyProperty.Register("HelpButtonVisible", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonVisiblePropertyChanged)));
		public static readonly DependencyProperty NextButtonEnabledProperty = DependencyProperty.Register("NextButtonEnabled", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonEnabledPropertyChanged)));
		public static readonly DependencyProperty NextButtonVisibilityProperty = NextButtonVisibilityPropertyKey.DependencyProperty;
		public static readonly DependencyProperty NextButtonVisibleProperty = DependencyProperty.Register("NextButtonVisible", typeof(bool?), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnButtonVisiblePropertyChanged)));
		/// <summary>
		/// NextPage and PreviousPage run validation and then coercion on every assigned value; see
		/// ValidatePageValue and CoercePageValue for the accepted forms.
		/// </summary>
		public static readonly DependencyProperty NextPageProperty = DependencyProperty.Register("NextPage", typeof(object), typeof(WizardPage), new FrameworkPropertyMetadata(null, null, new CoerceValueCallback(WizardPage.CoercePageValue)), new ValidateValueCallback(WizardPage.ValidatePageValue));
		/// <summary>
		/// PageType defaults to Interior and invalidates measure, arrange and render, since
		/// templates can lay out pages of different types differently.
		/// </summary>
		public static readonly DependencyProperty PageTypeProperty = DependencyProperty.Register("PageType", typeof(WizardPageType), typeof(WizardPage), new FrameworkPropertyMetadata(WizardPageType.Interior, FrameworkPropertyMetadataOptions.AffectsMeasure | FrameworkPropertyMetadataOptions.AffectsArrange | FrameworkPropertyMetadataOptions.AffectsRender));
		public static readonly DependencyProperty PreviousPageProperty = DependencyProperty.Register("PreviousPage", typeof(object), typeof(WizardPage), new FrameworkPropertyMetadata(null, null, new CoerceValueCallback(WizardPage.CoercePageValue)), new ValidateValueCallback(WizardPage.ValidatePageValue));
		/// <summary>
		/// Title has no layout effect, but a change is passed on to the owning wizard through
		/// OnTitlePropertyChanged.
		/// </summary>
		public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(WizardPage), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(WizardPage.OnTitlePropertyChanged)));
		
		// Methods
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static WizardPage()
		{
			// Overriding the default style key makes WPF use the theme style keyed on WizardPage
			// rather than the ContentControl style.
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(WizardPage), new FrameworkPropertyMetadata(typeof(WizardPage)));
			// Contained directional navigation stops arrow-key focus movement at the page's edges
			// instead of letting it leave the page.
			KeyboardNavigation.DirectionalNavigationProperty.OverrideMetadata(typeof(WizardPage), new FrameworkPropertyMetadata(KeyboardNavigationMode.Contained));
			// The page itself does not take keyboard focus; Tab moves straight to its content.
			Control.IsTabStopProperty.OverrideMetadata(typeof(WizardPage), new FrameworkPropertyMetadata(false));
			// Local tab navigation makes tab indexes inside the page resolve relative to the page
			// as a unit.
			KeyboardNavigation.TabNavigationProperty.OverrideMetadata(typeof(WizardPage), new FrameworkPropertyMetadata(KeyboardNavigationMode.Local));
		}

		[Description("Occurs when the wizard is cancelled while this page is selected, generally via a Cancel button click.")]
		public event RoutedEventHandler Cancel
		{
			add
			{
				// Handlers are stored in the routed-event handler store instead of a delegate
				// field, which is how a routed event raised by OnCancel reaches them.
				base.AddHandler(CancelEvent, value);
			}
			remove
			{
				base.RemoveHandler(CancelEvent, value);
			}
		}

		[Description("Occurs when the wizard is finished while this page is selected, generally via a Finish button click.")]
		public event RoutedEventHandler Finish
		{
			add
			{
				base.AddHandler(FinishEvent, value);
			}
			remove
			{
				base.RemoveHandler(FinishEvent, value);
			}
		}

		[Description("Occurs when help is requested for the wizard while this page is selected, generally via a Help button click.")]
		public event RoutedEventHandler Help
		{
			add
			{
				base.AddHandler(HelpEvent, value);
			}
			remove
			{
				base.RemoveHandler(HelpEvent, value);
			}
		}

		[Description("Occurs after this page is selected.")]
		public event EventHandler<WizardSelectedPageChangeEventArgs> Selected
		{
			add
			{
				base.AddHandler(SelectedEvent, value);
			}
			remove
			{
				base.RemoveHandler(SelectedEvent, value);
			}
		}

		[Description("Occurs before this page is selected.")]
		public event EventHandler<WizardSelectedPageChangeEventArgs> Selecting
		{
			add
			{
				base.AddHandler(SelectingEvent, value);
			}
			remove
			{
				base.RemoveHandler(SelectingEvent, value);
			}
		}

		[Description("Occurs after this page is unselected.")]
		public event EventHandler<WizardSelectedPageChangeEventArgs> Unselected
		{
			add
			{
				base.AddHandler(UnselectedEvent, value);
			}
			remove
			{
				base.RemoveHandler(UnselectedEvent, value);
			}
		}

		[Description("Occurs before this page is unselected.")]
		public event EventHandler<WizardSelectedPageChangeEventArgs> Unselecting
		{
			add
			{
				base.AddHandler(UnselectingEvent, value);
			}
			remove
			{
				base.RemoveHandler(UnselectingEvent, value);
			}
		}

		/// <summary>
		/// Runs after validation, turning a string that parses as an integer into an int. For
		/// example, "2" becomes the int 2, while "SummaryPage" or "2a" stays a string and is
		/// returned unchanged. Values that are already an int or a WizardPage pass through
		/// untouched.
		/// </summary>
		private static object CoercePageValue(DependencyObject dependencyObject, object value)
		{
			string s = value as string;
			if (s != null)
			{
				int num;
				if (int.TryParse(s, out num))
				{
					return num;
				}
			}
			return value;
		}

		/// <summary>
		/// Accepts only null, a string, a WizardPage or a boxed int. WPF rejects any other type,
		/// such as a double or a Button, by throwing ArgumentException from SetValue before
		/// coercion runs.
		/// </summary>
		private static bool ValidatePageValue(object value)
		{
			return ((((value == null) || (value as string) != null) || ((value as WizardPage) != null)) || (value is int));
		}
		
		/// <summary>
		/// Shared by every Enabled property. CommandManager.InvalidateRequerySuggested makes WPF
		/// raise RequerySuggested, so bound commands run CanExecute again and the buttons' enabled
		/// state reflects the new override.
		/// </summary>
		internal static void OnButtonEnabledPropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
		{
			if (e.OldValue != e.NewValue)
			{
				CommandManager.InvalidateRequerySuggested();
			}
		}
				
		/// <summary>
		/// The sender may be a WizardPage, or a Wizard whose currently selected page is then
		/// refreshed. When the wizard has no selected page, the null check makes the callback do
		/// nothing.
		/// </summary>
		internal static void OnButtonVisiblePropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
		{
			WizardPage wpage = (dependencyObject as WizardPage) ?? ((Wizard)dependencyObject).SelectedPage;
			if (wpage != null)
			{
				if (e.OldValue != e.NewValue)
				{
					wpage.UpdateVisibilityProperties();
				}
			}
		}

		private static void OnTitlePropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
		{
			// A page that is not inside a Wizard just stores the new title; nothing else is
			// notified.
			WizardPage page = (WizardPage)dependencyObject;
			if (page.Wizard != null)
			{
				page.Wizard.UpdateWindowTitle();
			}
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
		internal void UpdateVisibilityProperties()
		{
			bool? backButtonVisible = this.BackButtonVisible;
			if (backButtonVisible.HasValue)
			{
				// The HasValue test inside the condition is already guaranteed by the enclosing
				// if, so the result depends only on the stored bool.
				base.SetValue(BackButtonVisibilityPropertyKey, (backButtonVisible.GetValueOrDefault() && backButtonVisible.HasValue) ? Visibility.Visible : Visibility.Collapsed);
			}
			else if (this.Wizard != null)
			{
				base.SetValue(BackButtonVisibilityPropertyKey, this.Wizard.BackButtonVisible ? Visibility.Visible : Visibility.Collapsed);
			}
			bool? cancelButtonVisible = this.CancelButtonVisible;
			if (cancelButtonVisible.HasValue)
			{
				base.SetValue(CancelButtonVisibilityPropertyKey, (cancelButtonVisible.GetValueOrDefault() && cancelButtonVisible.HasValue) ? Visibility.Visible : Visibility.Collapsed);
			}
			else if (this.Wizard != null)
			{
				base.SetValue(CancelButtonVisibilityPropertyKey, this.Wizard.CancelButtonVisible ? Visibility.Visible : Visibility.Collapsed);
			}
			bool? finishButtonVisible = this.FinishButtonVisible;
			if (finishButtonVisible.HasValue)
			{
				base.SetValue(FinishButtonVisibilityPropertyKey, (finishButtonVisible.GetValueOrDefault() && finishButtonVisible.HasValue) ? Visibility.Visible : Visibility.Collapsed);
			}
			else if (this.Wizard != null)
			{
				base.SetValue(FinishButtonVisibilityPropertyKey, this.Wizard.FinishButtonVisible ? Visibility.Visible : Visibility.Collapsed);
			}
			bool? helpButtonVisible = this.HelpButtonVisible;
			if (helpButtonVisible.HasValue)
			{
				base.SetValue(HelpButtonVisibilityPropertyKey, (helpButtonVisible.GetValueOrDefault() && helpButtonVisible.HasValue) ? Visibility.Visible : Visibility.Collapsed);
			}
			else if (this.Wizard != null)
			{
				base.SetValue(HelpButtonVisibilityPropertyKey, this.Wizard.HelpButtonVisible ? Visibility.Visible : Visibility.Collapsed);
			}
			bool? nextButtonVisible = this.NextButtonVisible;
			if (nextButtonVisible.HasValue)
			{
				base.SetValue(NextButtonVisibilityPropertyKey, (nextButtonVisible.GetValueOrDefault() && nextButtonVisible.HasValue) ? Visibility.Visible : Visibility.Collapsed);
			}
			else if (this.Wizard != null)
			{
				base.SetValue(NextButtonVisibilityPropertyKey, this.Wizard.NextButtonVisible ? Visibility.Visible : Visibility.Collapsed);
			}
		}

		public bool? BackButtonEnabled
		{
			get
			{
				return (bool?)base.GetValue(BackButtonEnabledProperty);
			}
			set
			{
				base.SetValue(BackButtonEnabledProperty, value);
			}
		}

		public Visibility BackButtonVisibility
		{
			get
			{
				return (Visibility)base.GetValue(BackButtonVisibilityProperty);
			}
		}

		public bool? BackButtonVisible
		{
			get
			{
				return (bool?)base.GetValue(BackButtonVisibleProperty);
			}
			set
			{
				base.SetValue(BackButtonVisibleProperty, value);
			}
		}
		
		public bool? CancelButtonEnabled
		{
			get
			{
				return (bool?)base.GetValue(CancelButtonEnabledProperty);
			}
			set
			{
				base.SetValue(CancelButtonEnabledProperty, value);
			}
		}

		public Visibility CancelButtonVisibility
		{
			get
			{
				return (Visibility)base.GetValue(CancelButtonVisibilityProperty);
			}
		}

		public bool? CancelButtonVisible
		{
			get
			{
				return (bool?)base.GetValue(CancelButtonVisibleProperty);
			}
			set
			{
				base.SetValue(CancelButtonVisibleProperty, value);
			}
		}
		
		[Localizability(LocalizationCategory.Title)]
		public string Caption
		{
			get
			{
				return (string)base.GetValue(CaptionProperty);
			}
			set
			{
				base.SetValue(CaptionProperty, value);
			}
		}
		
		[Localizability(LocalizationCategory.Text)]
		public string Description
		{
			get
			{
				return (string)base.GetValue(DescriptionProperty);
			}
			set
			{
				base.SetValue(DescriptionProperty, value);
			}
		}
		
		public bool? FinishButtonEnabled
		{
			get
			{
				return (bool?)base.GetValue(FinishButtonEnabledProperty);
			}
			set
			{
				base.SetValue(FinishButtonEnabledProperty, value);
			}
		}

		public Visibility FinishButtonVisibility
		{
			get
			{
				return (Visibility)base.GetValue(FinishButtonVisibilityProperty);
			}
		}

		public bool? FinishButtonVisible
		{
			get
			{
				return (bool?)base.GetValue(FinishButtonVisibleProperty);
			}
			set
			{
				base.SetValue(FinishButtonVisibleProperty, value);
			}
		}

		/// <summary>
		/// Returns null before the template has been applied, or when the template has no
		/// PART_Header element or that element is not a Panel. Callers must check for null.
		/// </summary>
		public Panel Header
		{
			get
			{
				return (base.GetTemplateChild("PART_Header") as Panel);
			}
		}

		public Brush HeaderBackground
		{
			get
			{
				return (Brush)base.GetValue(HeaderBackgroundProperty);
			}
			set
			{
				base.SetValue(HeaderBackgroundProperty, value);
			}
		}

		public ImageSource HeaderImage
		{
			get
			{
				return (ImageSource)base.GetValue(HeaderImageProperty);
			}
			set
			{
				base.SetValue(HeaderImageProperty, value);
			}
		}

		public bool? HelpButtonEnabled
		{
			get
			{
				return (bool?)base.GetValue(HelpButtonEnabledProperty);
			}
			set
			{
				base.SetValue(HelpButtonEnabledProperty, value);
			}
		}

		public Visibility HelpButtonVisibility
		{
			get
			{
				return (Visibility)base.GetValue(HelpButtonVisibilityProperty);
			}
		}

		public bool? HelpButtonVisible
		{
			get
			{
				return (bool?)base.GetValue(HelpButtonVisibleProperty);
			}
			set
			{
				base.SetValue(HelpButtonVisibleProperty, value);
			}
		}
		
		/// <summary>
		/// Derived from the wizard's SelectedPage rather than stored on the page, so it is false
		/// whenever the page is outside a Wizard.
		/// </summary>
		public bool IsSelected
		{
			get
			{
				return ((this.Wizard != null) && (this.Wizard.SelectedPage == this));
			}
			set
			{
				// Only a true assignment inside a Wizard has an effect: it makes this page the
				// wizard's SelectedPage. Assigning false, or assigning while the page has no
				// owning Wizard, does nothing.
				if ((this.Wizard != null) && value)
				{
					this.Wizard.SelectedPage = this;
				}
			}
		}
				
		public bool? NextButtonEnabled
		{
			get
			{
				return (bool?)base.GetValue(NextButtonEnabledProperty);
			}
			set
			{
				base.SetValue(NextButtonEnabledProperty, value);
			}
		}

		public Visibility NextButtonVisibility
		{
			get
			{
				return (Visibility)base.GetValue(NextButtonVisibilityProperty);
			}
		}

		public bool? NextButtonVisible
		{
			get
			{
				return (bool?)base.GetValue(NextButtonVisibleProperty);
			}
			set
			{
				base.SetValue(NextButtonVisibleProperty, value);
			}
		}

		/// <summary>
		/// Holds whatever passed ValidatePageValue and CoercePageValue, so a reader must handle
		/// null, a WizardPage, a string or an int.
		/// </summary>
		public object NextPage
		{
			get
			{
				return base.GetValue(NextPageProperty);
			}
			set
			{
				base.SetValue(NextPageProperty, value);
			}
		}		

		/// <summary>
		/// The argument is raised as given, so the caller must set its RoutedEvent to CancelEvent
		/// for Cancel handlers to run. An override that does not call the base method stops the
		/// event from being raised.
		/// </summary>
		protected internal virtual void OnCancel(RoutedEventArgs e)
		{
			base.RaiseEvent(e);
		}

		/// <summary>
		/// UI Automation clients get a WizardPageWrapperAutomationPeer for this page instead of the
		/// default peer for a content control.
		/// </summary>
		protected override AutomationPeer OnCreateAutomationPeer()
		{
			return new WizardPageWrapperAutomationPeer(this);
		}

		protected internal virtual void OnFinish(RoutedEventArgs e)
		{
			base.RaiseEvent(e);
		}

		protected internal virtual void OnHelp(RoutedEventArgs e)
		{
			base.RaiseEvent(e);
		}

		/// <summary>
		/// As with OnCancel, the argument's RoutedEvent decides which of the four selection events
		/// the handlers receive. Because the routing is Direct, only handlers on this page are
		/// reached.
		/// </summary>
		protected internal virtual void OnSelected(WizardSelectedPageChangeEventArgs e)
		{
			base.RaiseEvent(e);
		}

		protected internal virtual void OnSelecting(WizardSelectedPageChangeEventArgs e)
		{
			base.RaiseEvent(e);
		}

		protected internal virtual void OnUnselected(WizardSelectedPageChangeEventArgs e)
		{
			base.RaiseEvent(e);
		}

		protected internal virtual void OnUnselecting(WizardSelectedPageChangeEventArgs e)
		{
			base.RaiseEvent(e);
		}

		public WizardPageType PageType
		{
			get
			{
				return (WizardPageType)base.GetValue(PageTypeProperty);
			}
			set
			{
				base.SetValue(PageTypeProperty, value);
			}
		}
		
		/// <summary>
		/// Takes the same forms as NextPage and goes through the same validation and coercion
		/// callbacks.
		/// </summary>
		public object PreviousPage
		{
			get
			{
				return base.GetValue(PreviousPageProperty);
			}
			set
			{
				base.SetValue(PreviousPageProperty, value);
			}
		}
		
		[Localizability(LocalizationCategory.Title)]
		public string Title
		{
			get
			{
				return (string)base.GetValue(TitleProperty);
			}
			set
			{
				base.SetValue(TitleProperty, value);
			}
		}

		/// <summary>
		/// Includes the element name so that a page is easy to tell apart in debugger views and
		/// logs. It falls back to the base text only when Name is null.
		/// </summary>
		public override string ToString()
		{
			if (this.Name != null)
			{
				return ("WizardPage(" + this.Name + ")");
			}
			return base.ToString();
		}

		/// <summary>
		/// Computed on each access. ItemsControlFromItemContainer returns the items control that
		/// owns this element as an item container, and the result is null when that control is not
		/// a Wizard or the page is not a container at all. The button-visibility fallback, the
		/// title update and IsSelected all depend on this lookup.
		/// </summary>
		public Wizard Wizard
		{
			get
			{
				return (ItemsControl.ItemsControlFromItemContainer(this) as Wizard);
			}
		}
	}
}
