using QuaneniaSoftware.Windows.Controls.Wizard.Automation.Peers;
using QuaneniaSoftware.Windows.Controls.Wizard.Themes;
using QuaneniaSoftware.Windows.Media.Animation;
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Threading;

namespace QuaneniaSoftware.Windows.Controls.Wizard {
	
	/// <summary>
	/// Represents a Microsoft-style interface element that divides work into parts.
	/// </summary>
	[TemplatePart(Name = "PART_TransitionPresenter", Type = typeof(TransitionPresenter))]
	[TemplatePart(Name = "PART_ButtonContainer", Type = typeof(WizardButtonContainer))]
	[StyleTypedProperty(Property = "ItemContainerStyle", StyleTargetType = typeof(WizardPage))]
	[SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
	[SuppressMessage("Microsoft.Naming", "CA1724:TypeNamesShouldNotMatchNamespaces")]
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	public class Wizard : ItemsControl {
		
		// Template part constants
		private const string PART_ButtonContainer = "PART_ButtonContainer";
		private const string PART_TransitionPresenter = "PART_TransitionPresenter";

		// Routed Events
		/// <summary>Identifies the Cancel routed event.</summary>
		public static readonly RoutedEvent CancelEvent;

		/// <summary>Identifies the Finish routed event.</summary>
		public static readonly RoutedEvent FinishEvent;

		/// <summary>Identifies the Help routed event.</summary>
		public static readonly RoutedEvent HelpEvent;

		/// <summary>Identifies the PreviewCancel routed event.</summary>
		public static readonly RoutedEvent PreviewCancelEvent;

		/// <summary>Identifies the PreviewFinish routed event.</summary>
		public static readonly RoutedEvent PreviewFinishEvent;

		/// <summary>Identifies the PreviewHelp routed event.</summary>
		public static readonly RoutedEvent PreviewHelpEvent;

		/// <summary>Identifies the PreviewSelectedPageChanged routed event.</summary>
		public static readonly RoutedEvent PreviewSelectedPageChangedEvent;

		/// <summary>Identifies the PreviewSelectedPageChanging routed event.</summary>
		public static readonly RoutedEvent PreviewSelectedPageChangingEvent;

		/// <summary>Identifies the SelectedPageChanged routed event.</summary>
		public static readonly RoutedEvent SelectedPageChangedEvent;

		/// <summary>Identifies the SelectedPageChanging routed event.</summary>
		public static readonly RoutedEvent SelectedPageChangingEvent;

		// Private Members
		private static readonly DependencyPropertyKey WindowTitleTextPropertyKey;

		// Dependency Properties
		/// <summary>Identifies the <see cref="BackButtonEnabled"/> dependency property.</summary>
		public static readonly DependencyProperty BackButtonEnabledProperty;

		/// <summary>Identifies the <see cref="BackButtonText"/> dependency property.</summary>
		public static readonly DependencyProperty BackButtonTextProperty;

		/// <summary>Identifies the <see cref="BackButtonVisible"/> dependency property.</summary>
		public static readonly DependencyProperty BackButtonVisibleProperty;

		/// <summary>Identifies the <see cref="BackwardProgressTransitionDuration"/> dependency property.</summary>
		public static readonly DependencyProperty BackwardProgressTransitionDurationProperty;

		/// <summary>Identifies the <see cref="ButtonContainerPadding"/> dependency property.</summary>
		public static readonly DependencyProperty ButtonContainerPaddingProperty;

		/// <summary>Identifies the <see cref="CancelButtonClosesWindow"/> dependency property.</summary>
		public static readonly DependencyProperty CancelButtonClosesWindowProperty;

		/// <summary>Identifies the <see cref="CancelButtonEnabled"/> dependency property.</summary>
		public static readonly DependencyProperty CancelButtonEnabledProperty;

		/// <summary>Identifies the <see cref="CancelButtonText"/> dependency property.</summary>
		public static readonly DependencyProperty CancelButtonTextProperty;

		/// <summary>Identifies the <see cref="CancelButtonVisible"/> dependency property.</summary>
		public static readonly DependencyProperty CancelButtonVisibleProperty;

		/// <summary>Identifies the <see cref="ExteriorPageWatermarkMinWidth"/> dependency property.</summary>
		public static readonly DependencyProperty ExteriorPageWatermarkMinWidthProperty;

		/// <summary>Identifies the <see cref="FinishButtonClosesWindow"/> dependency property.</summary>
		public static readonly DependencyProperty FinishButtonClosesWindowProperty;

		/// <summary>Identifies the <see cref="FinishButtonEnabled"/> dependency property.</summary>
		public static readonly DependencyProperty FinishButtonEnabledProperty;

		/// <summary>Identifies the <see cref="FinishButtonText"/> dependency property.</summary>
		public static readonly DependencyProperty FinishButtonTextProperty;

		/// <summary>Identifies the <see cref="FinishButtonVisible"/> dependency property.</summary>
		public static readonly DependencyProperty FinishButtonVisibleProperty;

		/// <summary>Identifies the <see cref="ForwardProgressTransitionDuration"/> dependency property.</summary>
		public static readonly DependencyProperty ForwardProgressTransitionDurationProperty;

		/// <summary>Identifies the <see cref="HelpButtonEnabled"/> dependency property.</summary>
		public static readonly DependencyProperty HelpButtonEnabledProperty;

		/// <summary>Identifies the <see cref="HelpButtonText"/> dependency property.</summary>
		public static readonly DependencyProperty HelpButtonTextProperty;

		/// <summary>Identifies the <see cref="HelpButtonVisible"/> dependency property.</summary>
		public static readonly DependencyProperty HelpButtonVisibleProperty;

		/// <summary>Identifies the <see cref="InteriorPageHeaderMinHeight"/> dependency property.</summary>
		public static readonly DependencyProperty InteriorPageHeaderMinHeightProperty;

		/// <summary>Identifies the <see cref="IsWindowDialogResultUpdatingEnabled"/> dependency property.</summary>
		public static readonly DependencyProperty IsWindowDialogResultUpdatingEnabledProperty;

		/// <summary>Identifies the <see cref="NavigationCommandsEnabled"/> dependency property.</summary>
		public static readonly DependencyProperty NavigationCommandsEnabledProperty;

		/// <summary>Identifies the <see cref="NextButtonEnabled"/> dependency property.</summary>
		public static readonly DependencyProperty NextButtonEnabledProperty;

		/// <summary>Identifies the <see cref="NextButtonText"/> dependency property.</summary>
		public static readonly DependencyProperty NextButtonTextProperty;

		/// <summary>Identifies the <see cref="NextButtonVisible"/> dependency property.</summary>
		public static readonly DependencyProperty NextButtonVisibleProperty;

		/// <summary>Identifies the <see cref="PageSequenceType"/> dependency property.</summary>
		public static readonly DependencyProperty PageSequenceTypeProperty;

		/// <summary>Identifies the <see cref="SelectedPage"/> dependency property.</summary>
		public static readonly DependencyProperty SelectedPageProperty;

		/// <summary>Identifies the <see cref="TransitionDefaultDirection"/> dependency property.</summary>
		public static readonly DependencyProperty TransitionDefaultDirectionProperty;

		/// <summary>Identifies the <see cref="TransitionSelector"/> dependency property.</summary>
		public static readonly DependencyProperty TransitionSelectorProperty;

		/// <summary>Identifies the <see cref="WindowCancelButton"/> dependency property.</summary>
		public static readonly DependencyProperty WindowCancelButtonProperty;

		/// <summary>Identifies the <see cref="WindowDefaultButton"/> dependency property.</summary>
		public static readonly DependencyProperty WindowDefaultButtonProperty;

		/// <summary>Identifies the <see cref="WindowTitleText"/> dependency property.</summary>
		public static readonly DependencyProperty WindowTitleTextProperty;

		/// <summary>Identifies the <see cref="WindowTitleBaseText"/> dependency property.</summary>
		public static readonly DependencyProperty WindowTitleBaseTextProperty;

		/// <summary>Identifies the <see cref="WindowTitleBehavior"/> dependency property.</summary>
		public static readonly DependencyProperty WindowTitleBehaviorProperty;

		/// <summary>Identifies the <see cref="WindowTitleCustomPageText"/> dependency property.</summary>
		public static readonly DependencyProperty WindowTitleCustomPageTextProperty;

		// Members
		private QuaneniaSoftware.Products.QuaneniaLicenseToken licenseToken;
		private StringCollection pageStack = new StringCollection();
		private WizardPageSelectionFlags selectionFlagsOverride = WizardPageSelectionFlags.Default;

		#region Events

		/// <summary>
		/// Occurs when the wizard is cancelled, generally via a Cancel button click.
		/// </summary>
		[Description("Occurs when the wizard is cancelled, generally via a Cancel button click.")]
		public event RoutedEventHandler Cancel {
			add { AddHandler(CancelEvent, value); }
			remove { RemoveHandler(CancelEvent, value); }
		}

		/// <summary>
		/// Occurs when the wizard is finished, generally via a Finish button click.
		/// </summary>
		[Description("Occurs when the wizard is finished, generally via a Finish button click.")]
		public event RoutedEventHandler Finish {
			add { AddHandler(FinishEvent, value); }
			remove { RemoveHandler(FinishEvent, value); }
		}

		/// <summary>
		/// Occurs when help is requested for the wizard, generally via a Help button click.
		/// </summary>
		[Description("Occurs when help is requested for the wizard, generally via a Help button click.")]
		public event RoutedEventHandler Help {
			add { AddHandler(HelpEvent, value); }
			remove { RemoveHandler(HelpEvent, value); }
		}

		/// <summary>
		/// Occurs when the wizard is cancelled, generally via a Cancel button click.
		/// </summary>
		[Description("Occurs when the wizard is cancelled, generally via a Cancel button click.")]
		public event RoutedEventHandler PreviewCancel {
			add { AddHandler(PreviewCancelEvent, value); }
			remove { RemoveHandler(PreviewCancelEvent, value); }
		}

		/// <summary>
		/// Occurs when the wizard is finished, generally via a Finish button click.
		/// </summary>
		[Description("Occurs when the wizard is finished, generally via a Finish button click.")]
		public event RoutedEventHandler PreviewFinish {
			add { AddHandler(PreviewFinishEvent, value); }
			remove { RemoveHandler(PreviewFinishEvent, value); }
		}

		/// <summary>
		/// Occurs when help is requested for the wizard, generally via a Help button click.
		/// </summary>
		[Description("Occurs when help is requested for the wizard, generally via a Help button click.")]
		public event RoutedEventHandler PreviewHelp {
			add { AddHandler(PreviewHelpEvent, value); }
			remove { RemoveHandler(PreviewHelpEvent, value); }
		}

		/// <summary>
		/// Occurs after the wizard's <see cref="SelectedPage"/> property has changed.
		/// </summary>
		[Description("Occurs after the wizard's SelectedPage property has changed.")]
		public event EventHandler<WizardSelectedPageChangeEventArgs> PreviewSelectedPageChanged {
			add { AddHandler(PreviewSelectedPageChangedEvent, value); }
			remove { RemoveHandler(PreviewSelectedPageChangedEvent, value); }
		}
		
		/// <summary>
		/// Occurs before the wizard's <see cref="SelectedPage"/> property has changed.
		/// </summary>
		[Description("Occurs before the wizard's SelectedPage property has changed.")]
		public event EventHandler<WizardSelectedPageChangeEventArgs> PreviewSelectedPageChanging {
			add { AddHandler(PreviewSelectedPageChangingEvent, value); }
			remove { RemoveHandler(PreviewSelectedPageChangingEvent, value); }
		}

		/// <summary>
		/// Occurs after the wizard's <see cref="SelectedPage"/> property has changed.
		/// </summary>
		[Description("Occurs after the wizard's SelectedPage property has changed.")]
		public event EventHandler<WizardSelectedPageChangeEventArgs> SelectedPageChanged {
			add { AddHandler(SelectedPageChangedEvent, value); }
			remove { RemoveHandler(SelectedPageChangedEvent, value); }
		}

		/// <summary>
		/// Occurs before the wizard's <see cref="SelectedPage"/> property has changed.
		/// </summary>
		[Description("Occurs before the wizard's SelectedPage property has changed.")]
		public event EventHandler<WizardSelectedPageChangeEventArgs> SelectedPageChanging {
			add { AddHandler(SelectedPageChangingEvent, value); }
			remove { RemoveHandler(SelectedPageChangingEvent, value); }
		}

		#endregion

		#region Static Constructor
		
		/// <summary>
		/// Static constructor for the class.
		/// </summary>
		[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static Wizard() {
			CancelEvent = EventManager.RegisterRoutedEvent("Cancel", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(Wizard));
			FinishEvent = EventManager.RegisterRoutedEvent("Finish", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(Wizard));
			HelpEvent = EventManager.RegisterRoutedEvent("Help", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(Wizard));
			
			PreviewCancelEvent = EventManager.RegisterRoutedEvent("PreviewCancel", RoutingStrategy.Tunnel, typeof(RoutedEventHandler), typeof(Wizard));
			PreviewFinishEvent = EventManager.RegisterRoutedEvent("PreviewFinish", RoutingStrategy.Tunnel, typeof(RoutedEventHandler), typeof(Wizard));
			PreviewHelpEvent = EventManager.RegisterRoutedEvent("PreviewHelp", RoutingStrategy.Tunnel, typeof(RoutedEventHandler), typeof(Wizard));
			PreviewSelectedPageChangedEvent = EventManager.RegisterRoutedEvent("PreviewSelectedPageChanged", RoutingStrategy.Tunnel, typeof(EventHandler<WizardSelectedPageChangeEventArgs>), typeof(Wizard));
			PreviewSelectedPageChangingEvent = EventManager.RegisterRoutedEvent("PreviewSelectedPageChanging", RoutingStrategy.Tunnel, typeof(EventHandler<WizardSelectedPageChangeEventArgs>), typeof(Wizard));
			SelectedPageChangedEvent = EventManager.RegisterRoutedEvent("SelectedPageChanged", RoutingStrategy.Bubble, typeof(EventHandler<WizardSelectedPageChangeEventArgs>), typeof(Wizard));
			SelectedPageChangingEvent = EventManager.RegisterRoutedEvent("SelectedPageChanging", RoutingStrategy.Bubble, typeof(EventHandler<WizardSelectedPageChangeEventArgs>), typeof(Wizard));

			WindowTitleTextPropertyKey = DependencyProperty.RegisterReadOnly("WindowTitleText", typeof(string), typeof(Wizard), new FrameworkPropertyMetadata(null));
			
			BackButtonEnabledProperty = DependencyProperty.Register("BackButtonEnabled", typeof(bool?), typeof(Wizard), new FrameworkPropertyMetadata(null, WizardPage._ButtonEnabledChanged));
			BackButtonTextProperty = DependencyProperty.Register("BackButtonText", typeof(string), typeof(Wizard), new FrameworkPropertyMetadata("&Back", FrameworkPropertyMetadataOptions.AffectsMeasure));
			BackButtonVisibleProperty = DependencyProperty.Register("BackButtonVisible", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true, WizardPage._ButtonVisibleChanged));
			BackwardProgressTransitionDurationProperty = DependencyProperty.Register("BackwardProgressTransitionDuration", typeof(Duration), typeof(Wizard), new FrameworkPropertyMetadata(new Duration(TimeSpan.FromMilliseconds(500))));
			ButtonContainerPaddingProperty = DependencyProperty.Register("ButtonContainerPadding", typeof(Thickness), typeof(Wizard), new FrameworkPropertyMetadata(new Thickness(7), FrameworkPropertyMetadataOptions.AffectsMeasure));
			CancelButtonClosesWindowProperty = DependencyProperty.Register("CancelButtonClosesWindow", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true));
			CancelButtonEnabledProperty = DependencyProperty.Register("CancelButtonEnabled", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true, WizardPage._ButtonEnabledChanged));
			CancelButtonTextProperty = DependencyProperty.Register("CancelButtonText", typeof(string), typeof(Wizard), new FrameworkPropertyMetadata("Cancel", FrameworkPropertyMetadataOptions.AffectsMeasure));
			CancelButtonVisibleProperty = DependencyProperty.Register("CancelButtonVisible", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true, WizardPage._ButtonVisibleChanged));
			ExteriorPageWatermarkMinWidthProperty = DependencyProperty.Register("ExteriorPageWatermarkMinWidth", typeof(double), typeof(Wizard), new FrameworkPropertyMetadata(164.0, FrameworkPropertyMetadataOptions.AffectsMeasure));
			FinishButtonClosesWindowProperty = DependencyProperty.Register("FinishButtonClosesWindow", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true));
			FinishButtonEnabledProperty = DependencyProperty.Register("FinishButtonEnabled", typeof(bool?), typeof(Wizard), new FrameworkPropertyMetadata(null, WizardPage._ButtonEnabledChanged));
			FinishButtonTextProperty = DependencyProperty.Register("FinishButtonText", typeof(string), typeof(Wizard), new FrameworkPropertyMetadata("&Finish", FrameworkPropertyMetadataOptions.AffectsMeasure));
			FinishButtonVisibleProperty = DependencyProperty.Register("FinishButtonVisible", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true, WizardPage._ButtonVisibleChanged));
			ForwardProgressTransitionDurationProperty = DependencyProperty.Register("ForwardProgressTransitionDuration", typeof(Duration), typeof(Wizard), new FrameworkPropertyMetadata(new Duration(TimeSpan.FromMilliseconds(500))));
			HelpButtonEnabledProperty = DependencyProperty.Register("HelpButtonEnabled", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true, WizardPage._ButtonEnabledChanged));
			HelpButtonTextProperty = DependencyProperty.Register("HelpButtonText", typeof(string), typeof(Wizard), new FrameworkPropertyMetadata("&Help", FrameworkPropertyMetadataOptions.AffectsMeasure));
			HelpButtonVisibleProperty = DependencyProperty.Register("HelpButtonVisible", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true, WizardPage._ButtonVisibleChanged));
			InteriorPageHeaderMinHeightProperty = DependencyProperty.Register("InteriorPageHeaderMinHeight", typeof(double), typeof(Wizard), new FrameworkPropertyMetadata(56.0, FrameworkPropertyMetadataOptions.AffectsMeasure));
			IsWindowDialogResultUpdatingEnabledProperty = DependencyProperty.Register("IsWindowDialogResultUpdatingEnabled", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(false));
			NavigationCommandsEnabledProperty = DependencyProperty.Register("NavigationCommandsEnabled", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true));
			NextButtonEnabledProperty = DependencyProperty.Register("NextButtonEnabled", typeof(bool?), typeof(Wizard), new FrameworkPropertyMetadata(null, WizardPage._ButtonEnabledChanged));
			NextButtonTextProperty = DependencyProperty.Register("NextButtonText", typeof(string), typeof(Wizard), new FrameworkPropertyMetadata("&Next", FrameworkPropertyMetadataOptions.AffectsMeasure));
			NextButtonVisibleProperty = DependencyProperty.Register("NextButtonVisible", typeof(bool), typeof(Wizard), new FrameworkPropertyMetadata(true, WizardPage._ButtonVisibleChanged));
			PageSequenceTypeProperty = DependencyProperty.Register("PageSequenceType", typeof(WizardPageSequenceType), typeof(Wizard), new FrameworkPropertyMetadata(WizardPageSequenceType.Normal, _PageSequenceTypeChanged));
			SelectedPageProperty = DependencyProperty.Register("SelectedPage", typeof(WizardPage), typeof(Wizard), new FrameworkPropertyMetadata(null, _SelectedPageChanged, _CoerceSelectedPage));
			TransitionDefaultDirectionProperty = DependencyProperty.Register("TransitionDefaultDirection", typeof(TransitionDirection), typeof(Wizard), new FrameworkPropertyMetadata(TransitionDirection.Left));
			TransitionSelectorProperty = DependencyProperty.Register("TransitionSelector", typeof(TransitionSelector), typeof(Wizard), new FrameworkPropertyMetadata(null));
			WindowCancelButtonProperty = DependencyProperty.Register("WindowCancelButton", typeof(WizardWindowCancelButton), typeof(Wizard), new FrameworkPropertyMetadata(WizardWindowCancelButton.Cancel, _WindowButtonsChanged));
			WindowDefaultButtonProperty = DependencyProperty.Register("WindowDefaultButton", typeof(WizardWindowDefaultButton), typeof(Wizard), new FrameworkPropertyMetadata(WizardWindowDefaultButton.FinishThenNext, _WindowButtonsChanged));
			WindowTitleTextProperty = Wizard.WindowTitleTextPropertyKey.DependencyProperty;
			WindowTitleBaseTextProperty = DependencyProperty.Register("WindowTitleBaseText", typeof(string), typeof(Wizard), new FrameworkPropertyMetadata("Wizard", _WindowTitlePropertyChanged));
			WindowTitleBehaviorProperty = DependencyProperty.Register("WindowTitleBehavior", typeof(WizardWindowTitleBehavior), typeof(Wizard), new FrameworkPropertyMetadata(WizardWindowTitleBehavior.None, _WindowTitlePropertyChanged));
			WindowTitleCustomPageTextProperty = DependencyProperty.Register("WindowTitleCustomPageText", typeof(string), typeof(Wizard), new FrameworkPropertyMetadata("Page {0} of {1}: {2}", _WindowTitlePropertyChanged));

			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.CancelEvent, new RoutedEventHandler(Wizard._Cancel));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.FinishEvent, new RoutedEventHandler(Wizard._Finish));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.HelpEvent, new RoutedEventHandler(Wizard._Help));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.PreviewCancelEvent, new RoutedEventHandler(Wizard._PreviewCancel));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.PreviewFinishEvent, new RoutedEventHandler(Wizard._PreviewFinish));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.PreviewHelpEvent, new RoutedEventHandler(Wizard._PreviewHelp));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.PreviewSelectedPageChangedEvent, new EventHandler<WizardSelectedPageChangeEventArgs>(Wizard._PreviewSelectedPageChanged));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.PreviewSelectedPageChangingEvent, new EventHandler<WizardSelectedPageChangeEventArgs>(Wizard._PreviewSelectedPageChanging));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.SelectedPageChangedEvent, new EventHandler<WizardSelectedPageChangeEventArgs>(Wizard._SelectedPageChanged));
			EventManager.RegisterClassHandler(typeof(Wizard), Wizard.SelectedPageChangingEvent, new EventHandler<WizardSelectedPageChangeEventArgs>(Wizard._SelectedPageChanging));
			EventManager.RegisterClassHandler(typeof(Wizard), TransitionPresenter.TransitionCompletedEvent, new RoutedPropertyChangedEventHandler<object>(Wizard._OnTransitionCompleted));

			Control.IsTabStopProperty.OverrideMetadata(typeof(Wizard), new FrameworkPropertyMetadata(false));
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(Wizard), new FrameworkPropertyMetadata(typeof(Wizard)));
			KeyboardNavigation.DirectionalNavigationProperty.OverrideMetadata(typeof(Wizard), new FrameworkPropertyMetadata(KeyboardNavigationMode.Contained));

			// Load my theme
			if (BrowserInteropHelper.IsBrowserHosted) new WizardAssemblyThemedResourceDictionaryRegistrar().Register();
		}
		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="Wizard"/> class.
		/// </summary>
		public Wizard() {
			CommandBindings.Add(new CommandBinding(NavigationCommands.BrowseBack, _BrowseBackward, _CanBrowseBackward));
			CommandBindings.Add(new CommandBinding(NavigationCommands.BrowseForward, _BrowseForward, _CanBrowseForward));
			AddHandler(FrameworkElement.LoadedEvent, new RoutedEventHandler(HandleLoaded));
			AddHandler(FrameworkElement.UnloadedEvent, new RoutedEventHandler(HandleUnloaded));
		}
		#endregion
		
		#region Event Handlers
		private void _CanBrowseBackward(object sender, CanExecuteRoutedEventArgs e) { 
			e.CanExecute = (NavigationCommandsEnabled ? WizardCommands.PreviousPage.CanExecute(null, this) : false); 
		}

		private void _BrowseBackward(object sender, ExecutedRoutedEventArgs e) {
			BacktrackToPreviousPage();
		}

		private void _CanBrowseForward(object sender, CanExecuteRoutedEventArgs e) { 
			e.CanExecute = (NavigationCommandsEnabled ? WizardCommands.NextPage.CanExecute(null, this) : false); 
		}
		
		private void _BrowseForward(object sender, ExecutedRoutedEventArgs e) {
			GoToNextPage();
		}

		private static object _CoerceSelectedPage(DependencyObject d, object value) {
			Wizard wizard = (Wizard)d;
			WizardPage newSelectedPage = (WizardPage)value;

			// If the selected page is not in this collection, keep the current selection
			if (newSelectedPage != null && !wizard.Items.Contains(newSelectedPage)) return wizard.SelectedPage;

			if (wizard.IsLoaded && wizard.licenseToken != null && !wizard.licenseToken.IsValid && !wizard.licenseToken.IsUnlicensedProduct && wizard.Items.IndexOf(newSelectedPage) > 1) {
				string message = "The license has expired and is not valid for the current version of this product.  Please obtain a new license.";
				if (BrowserInteropHelper.IsBrowserHosted) message += Environment.NewLine + Environment.NewLine + "This is an unregistered trial version.";
				MessageBox.Show(message, "Unregistered Product", MessageBoxButton.OK, MessageBoxImage.Information);
				return wizard.SelectedPage;
			}

			WizardSelectedPageChangeEventArgs eventArgs = new WizardSelectedPageChangeEventArgs(wizard.SelectedPage, newSelectedPage, wizard.selectionFlagsOverride, Wizard.PreviewSelectedPageChangingEvent);
			eventArgs.Source = wizard;
			wizard.RaiseEvent(eventArgs);

			// Verify the page may be unselected
			if (!eventArgs.Handled && eventArgs.OldSelectedPage != null) {
				eventArgs.Source = eventArgs.OldSelectedPage;
				eventArgs.RoutedEvent = WizardPage.UnselectingEvent;
				eventArgs.OldSelectedPage.OnUnselecting(eventArgs);
			}

			// Verify the page may be selected
			if (!eventArgs.Handled && eventArgs.NewSelectedPage != null) {
				eventArgs.Source = eventArgs.NewSelectedPage;
				eventArgs.RoutedEvent = WizardPage.SelectingEvent;
				eventArgs.NewSelectedPage.OnSelecting(eventArgs);
			}

			// Raise the wizard's event
			if (!eventArgs.Handled) {
				eventArgs.Source = wizard;
				eventArgs.RoutedEvent = Wizard.SelectedPageChangingEvent;
				wizard.RaiseEvent(eventArgs);
			}

			// If an event handler cancelled, return the current value
			if (eventArgs.Cancel) {
				wizard.selectionFlagsOverride = WizardPageSelectionFlags.Default;
				return wizard.SelectedPage;
			}

			return eventArgs.NewSelectedPage;
		}
		
		private static void _Cancel(object sender, RoutedEventArgs e) {
			((Wizard)sender).OnCancel(e);
		}

		private static void _Finish(object sender, RoutedEventArgs e) {
			((Wizard)sender).OnFinish(e);
		}
		
		private static void _Help(object sender, RoutedEventArgs e) {
			((Wizard)sender).OnHelp(e);
		}

		private void HandleLoaded(object sender, RoutedEventArgs e) {
			licenseToken = new QuaneniaSoftware.Products.Wizard.WizardLicenseToken(this);

			if (IsKeyboardFocusWithin) return;
			if (SelectedPage == null) return;
			if (BrowserInteropHelper.IsBrowserHosted) return;

			_OnLoadedFocusWorkaround();
		}

		private void HandleUnloaded(object sender, RoutedEventArgs e) {
			if (this.licenseToken != null) {
				this.licenseToken.Dispose();
				this.licenseToken = null;
			}
		}
		
		private static void _PageSequenceTypeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			Wizard wizard = (Wizard)d;

			wizard.PageStack.Clear();
			if (wizard.PageSequenceType != WizardPageSequenceType.Stack) return; // Stop processing non-stack based page sequences
			if (wizard.SelectedPage != null) {
				if (wizard.SelectedPage.Name != null) wizard.PageStack.Add(wizard.SelectedPage.Name);
			}
		}

		private static void _PreviewCancel(object sender, RoutedEventArgs e) {
			((Wizard)sender).OnPreviewCancel(e);
		}

		private static void _PreviewFinish(object sender, RoutedEventArgs e) {
			((Wizard)sender).OnPreviewFinish(e);
		}
		
		private static void _PreviewHelp(object sender, RoutedEventArgs e) {
			((Wizard)sender).OnPreviewHelp(e);
		}
		
		private static void _PreviewSelectedPageChanged(object sender, WizardSelectedPageChangeEventArgs e) {
			((Wizard)sender).OnPreviewSelectedPageChanged(e);
		}
		
		private static void _PreviewSelectedPageChanging(object sender, WizardSelectedPageChangeEventArgs e) {
			((Wizard)sender).OnPreviewSelectedPageChanging(e);
		}
		
		private static void _SelectedPageChanged(object sender, WizardSelectedPageChangeEventArgs e) { 
			((Wizard)sender).OnSelectedPageChanged(e);
		}
		
		private static void _SelectedPageChanging(object sender, WizardSelectedPageChangeEventArgs e) {
			((Wizard)sender).OnSelectedPageChanging(e);
		}
		
		private static void _SelectedPageChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			Wizard wizard = (Wizard)d;
			WizardSelectedPageChangeEventArgs eventArgs = new WizardSelectedPageChangeEventArgs(e.OldValue as WizardPage, e.NewValue as WizardPage, wizard.selectionFlagsOverride, Wizard.PreviewSelectedPageChangedEvent);
			eventArgs.Source = wizard;
			wizard.selectionFlagsOverride = WizardPageSelectionFlags.Default;

			wizard._UpdatePageVisibility(eventArgs.OldSelectedPage, eventArgs.NewSelectedPage, eventArgs.SelectionFlags);

			// --- Structure Transformations - Stack
			if (eventArgs.NewSelectedPage != null && eventArgs.NewSelectedPage.Name != null && wizard.PageSequenceType == WizardPageSequenceType.Stack
				&& (eventArgs.SelectionFlags & WizardPageSelectionFlags.ForwardProgress) == WizardPageSelectionFlags.ForwardProgress) {
				// Push the page when moving forward, unless it is already on top
				if (wizard.PageStack.Count == 0 || wizard.PageStack[0] != eventArgs.NewSelectedPage.Name) wizard.PageStack.Insert(0, eventArgs.NewSelectedPage.Name);
			}
			// ---

			wizard.UpdateWindowTitle();
			wizard._OnWindowButtonsChanged();

			if (eventArgs.NewSelectedPage != null) eventArgs.NewSelectedPage.Initialize();

			// Raise automation events
			if (eventArgs.OldSelectedPage != null) {
				WizardPageAutomationPeer oldPeer = UIElementAutomationPeer.CreatePeerForElement(eventArgs.OldSelectedPage) as WizardPageAutomationPeer;
				if (oldPeer != null) oldPeer.RaiseAutomationSelectedEvent();
			}
			if (eventArgs.NewSelectedPage != null) {
				WizardPageAutomationPeer newPeer = UIElementAutomationPeer.CreatePeerForElement(eventArgs.NewSelectedPage) as WizardPageAutomationPeer;
				if (newPeer != null) {
					newPeer.RaiseAutomationSelectedEvent();
					newPeer.RaiseAutomationInvokedEvent();
				}
			}

			// Raise the preview event
			wizard.RaiseEvent(eventArgs);

			if (!eventArgs.Handled && eventArgs.OldSelectedPage != null) {
				eventArgs.Source = eventArgs.OldSelectedPage;
				eventArgs.RoutedEvent = WizardPage.UnselectedEvent;
				eventArgs.OldSelectedPage.OnUnselected(eventArgs);
			}
			if (!eventArgs.Handled && eventArgs.NewSelectedPage != null) {
				eventArgs.Source = eventArgs.NewSelectedPage;
				eventArgs.RoutedEvent = WizardPage.SelectedEvent;
				eventArgs.NewSelectedPage.OnSelected(eventArgs);
			}

			// Raise the wizard's event
			if (!eventArgs.Handled) {
				eventArgs.Source = wizard;
				eventArgs.RoutedEvent = Wizard.SelectedPageChangedEvent;
				wizard.RaiseEvent(eventArgs);
			}
			
			// Raise CanXxx on all Commands
			CommandManager.InvalidateRequerySuggested();
		}

		private static void _OnTransitionCompleted(object sender, RoutedPropertyChangedEventArgs<object> e) {
			Wizard wizard = sender as Wizard;
			TransitionPresenter presenter = e.OriginalSource as TransitionPresenter;
			WizardPage oldPage = e.OldValue as WizardPage, newPage = e.NewValue as WizardPage;
			if ((wizard == null || !wizard.InDesignMode) && oldPage != null) oldPage.Visibility = Visibility.Hidden;
			if (newPage == null) return;
			newPage.Visibility = Visibility.Visible;
			if (presenter == null || presenter.IsTransitioning || wizard == null) return;
			if (wizard.IsKeyboardFocusWithin) {
				wizard.UpdateLayout();
				newPage.MoveFocus(new TraversalRequest(FocusNavigationDirection.First));
			}
		}

		private static void _WindowButtonsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			Wizard wizard = (Wizard)d;
			wizard._OnWindowButtonsChanged();
		}

		private static void _WindowTitlePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			Wizard wizard = (Wizard)d;
			wizard.UpdateWindowTitle();
		}
		#endregion

		#region Methods

		internal WizardPage _GetAdjacentPage(int startIndex, bool forward, bool lookIn) {
			for (int i = startIndex, j = 0; j < this.Items.Count; j++) {
				i += (forward ? 1 : -1);			
				if (lookIn) {
					if (i >= this.Items.Count) i = 0;
					else if (i < 0) i = this.Items.Count - 1;
				} else if (i < 0 || i >= this.Items.Count) return null;

				if (this.Items[i] is WizardPage && (this.Items[i] as WizardPage).IsEnabled) return this.Items[i] as WizardPage;
			}
			return null;
		}

		internal Window _GetParentWindow() {
			DependencyObject parent = this;
			
			while (true) {
				parent = VisualTreeHelper.GetParent(parent);
				if (parent == null) return null;
				if (parent is Window) return parent as Window;
			}
		}

		internal WizardPage _GetPageByName(string name) {
			WizardPage result = null, element = null;
			foreach (object item in this.Items) {
				element = (WizardPage)item;
				if (element.Name == name) {
					result = element;
					break;
				}
			}
			return result;
		}
		
		private void _OnLoadedFocusWorkaround() {
			Window parentWindow = Window.GetWindow(this);
			
			// If the parent window is the keyboard focused element, move focus to the selected page once idle
			if (parentWindow != null) {
				if (parentWindow.IsKeyboardFocused) Dispatcher.BeginInvoke(DispatcherPriority.Background, new DispatcherOperationCallback(_HandleGotFocus), null);
			}
		}

		[SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
		internal void _OnWindowButtonsChanged() {
			WizardButtonContainer buttonContainer = this.ButtonContainer;
			if (buttonContainer == null || this.InDesignMode) return;

			// Resolve which button acts as the default button
			WizardWindowDefaultButton defaultButton = this.WindowDefaultButton;
			if (defaultButton == WizardWindowDefaultButton.FinishThenNext) {
				defaultButton = WizardWindowDefaultButton.Next;
				if (this.SelectedPage != null && buttonContainer.FinishButton is Button && this.SelectedPage.FinishButtonVisibility == Visibility.Visible
					&& WizardCommands.Finish.CanExecute(null, this))
					defaultButton = WizardWindowDefaultButton.Finish;
			} else if (defaultButton == WizardWindowDefaultButton.NextThenFinish) {
				defaultButton = WizardWindowDefaultButton.Finish;
				if (this.SelectedPage != null && buttonContainer.NextButton is Button && this.SelectedPage.NextButtonVisibility == Visibility.Visible
					&& WizardCommands.NextPage.CanExecute(null, this))
					defaultButton = WizardWindowDefaultButton.Next;
			}

			Button nextButton = buttonContainer.NextButton as Button;
			Button finishButton = buttonContainer.FinishButton as Button;
			switch (defaultButton) {
				case WizardWindowDefaultButton.Next:
					if (nextButton != null) nextButton.IsDefault = true;
					if (finishButton != null) finishButton.IsDefault = false;
					break;
				case WizardWindowDefaultButton.Finish:
					if (nextButton != null) nextButton.IsDefault = false;
					if (finishButton != null) finishButton.IsDefault = true;
					break;
				default:
					if (nextButton != null && nextButton.IsDefault) nextButton.IsDefault = false;
					if (finishButton != null && finishButton.IsDefault) finishButton.IsDefault = false;
					break;
			}

			// Update the cancel button
			Button cancelButton = buttonContainer.CancelButton as Button;
			if (cancelButton == null) return;
			if (this.WindowCancelButton == WizardWindowCancelButton.Cancel) cancelButton.IsCancel = true;
			else if (cancelButton.IsCancel) cancelButton.IsCancel = false;
		}
		
		private void _UpdatePageVisibility(WizardPage oldSelectedPage, WizardPage newSelectedPage, WizardPageSelectionFlags flags) {
			TransitionPresenter presenter = this.TransitionPresenter;

			if (presenter != null) {
				if ((flags & WizardPageSelectionFlags.BackwardProgress) == WizardPageSelectionFlags.BackwardProgress) {
					presenter.DefaultDuration = this.BackwardProgressTransitionDuration;
					presenter.DefaultMode = TransitionMode.Backward;
				} else {
					presenter.DefaultDuration = this.ForwardProgressTransitionDuration;
					presenter.DefaultMode = TransitionMode.Forward;
				}
				presenter.Content = newSelectedPage;
			} else {
				if (newSelectedPage != null) newSelectedPage.Visibility = Visibility.Visible;
				if (oldSelectedPage != null && !this.InDesignMode) oldSelectedPage.Visibility = Visibility.Hidden;
			}

			if (this.IsKeyboardFocusWithin && this.SelectedPage != null) {
				this.UpdateLayout();
				this.SelectedPage.MoveFocus(new TraversalRequest(FocusNavigationDirection.First));
			}
		}
		#endregion
		
		#region Public Properties
		
		/// <summary>
		/// Gets or sets whether the BackButton is enabled and provides access to it's internal value.
		/// </summary>
		public bool? BackButtonEnabled {
			get { return (bool?) GetValue(BackButtonEnabledProperty); }
			set { SetValue(BackButtonEnabledProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets the text that is displayed within the wizard Back button.
		/// </summary>
		/// <value>A string value.</value>
		[Localizability(LocalizationCategory.Text)]
		public string BackButtonText {
			get { return (string) GetValue(BackButtonTextProperty); }
			set { SetValue(BackButtonTextProperty, value); }
		}
		
		/// <summary>
		/// Gets a value indicating whether the wizard Back button is visible.
		/// </summary>
		/// <value><c>true</c> to show the wizard button; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool BackButtonVisible {
			get { return (bool) GetValue(BackButtonVisibleProperty); }
			set { SetValue(BackButtonVisibleProperty, value); }
		}
		
		/// <summary>
		/// Moves back to the specified page.
		/// </summary>
		/// <param name="page">The <see cref="WizardPage"/> object to move back to.</param>
		public void BacktrackToPage(WizardPage page) {
			WizardCommands.BacktrackToPage.Execute(page, this);
		}
		
		/// <summary>
		/// Gets or sets the duration of backward transition animations.
		/// </summary>
		/// <value>A <see cref="Duration"/> value.</value>
		public Duration BackwardProgressTransitionDuration {
			get { return (Duration) GetValue(BackwardProgressTransitionDurationProperty); }
			set { SetValue(BackwardProgressTransitionDurationProperty, value); }
		}

		/// <summary>
		/// Gets the inner wizard button container.
		/// </summary>
		/// <value>A <see cref="WizardButtonContainer"/> value.</value>
		public WizardButtonContainer ButtonContainer { 
			get { return GetTemplateChild(Wizard.PART_ButtonContainer) as WizardButtonContainer; }
		}

		/// <summary>
		/// Gets or sets the padding for the button container.
		/// </summary>
		/// <value>A <see cref="Thickness"/> value.</value>
		public Thickness ButtonContainerPadding {
			get { return (Thickness) GetValue(ButtonContainerPaddingProperty); }
			set { SetValue(ButtonContainerPaddingProperty, value); }
		}

		/// <summary>
		/// Gets or sets whether the Cancel button will close the wizard window.
		/// </summary>
		/// <value><c>true</c> to close the wizard window; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool CancelButtonClosesWindow {
			get { return (bool) GetValue(CancelButtonClosesWindowProperty); }
			set { SetValue(CancelButtonClosesWindowProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets whether the wizard Cancel button is enabled.
		/// </summary>
		/// <value><c>true</c> to enable the wizard button; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool CancelButtonEnabled {
			get { return (bool) GetValue(CancelButtonEnabledProperty); }
			set { SetValue(CancelButtonEnabledProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets the text that is displayed within the wizard Cancel button.
		/// </summary>
		/// <value>A string value.</value>
		[Localizability(LocalizationCategory.Text)]
		public string CancelButtonText {
			get { return (string) GetValue(CancelButtonTextProperty); }
			set { SetValue(CancelButtonTextProperty, value); }
		}
		
		/// <summary>
		/// Gets a value indicating whether the wizard Cancel button is visible.
		/// </summary>
		/// <value><c>true</c> to show the wizard button; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool CancelButtonVisible {
			get { return (bool) GetValue(CancelButtonVisibleProperty); }
			set { SetValue(CancelButtonVisibleProperty, value); }
		}
		
		/// <summary>
		/// Executes the cancel command.
		/// </summary>
		public void ExecuteCancel() {
			WizardCommands.Cancel.Execute(null, this);
		}
		
		/// <summary>
		/// Executes the finish command.
		/// </summary>
		public void ExecuteFinish() {
			WizardCommands.Finish.Execute(null, this);
		}

		/// <summary>
		/// Executes the help command.
		/// </summary>
		public void ExecuteHelp() {
			WizardCommands.Help.Execute(null, this);
		}

		/// <summary>
		/// Gets or sets the minimum width of the exterior page watermark.
		/// </summary>
		/// <value>A <see cref="double"/> value that represents the minimum width of the exterior page watermark.</value>
		public double ExteriorPageWatermarkMinWidth {
			get { return (double) GetValue(ExteriorPageWatermarkMinWidthProperty); }
			set { SetValue(ExteriorPageWatermarkMinWidthProperty, value); }
		}

		/// <summary>
		/// Gets or sets whether the Finish button will close the wizard window.
		/// </summary>
		/// <value><c>true</c> to close the wizard window; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool FinishButtonClosesWindow {
			get { return (bool) GetValue(FinishButtonClosesWindowProperty); }
			set { SetValue(FinishButtonClosesWindowProperty, value); }
		}

		/// <summary>
		/// Gets or sets whether the wizard Finish button is enabled and provides access to it's internal value.
		/// </summary>
		public bool? FinishButtonEnabled {
			get { return (bool?) GetValue(FinishButtonEnabledProperty); }
			set { SetValue(FinishButtonEnabledProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets the text that is displayed within the wizard Finish button.
		/// </summary>
		/// <value>A string value.</value>
		[Localizability(LocalizationCategory.Text)]
		public string FinishButtonText {
			get { return (string) GetValue(FinishButtonTextProperty); }
			set { SetValue(FinishButtonTextProperty, value); }
		}

		/// <summary>
		/// Gets a value indicating whether the wizard Finish button is visible.
		/// </summary>
		/// <value><c>true</c> to show the wizard button; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool FinishButtonVisible {
			get { return (bool) GetValue(FinishButtonVisibleProperty); }
			set { SetValue(FinishButtonVisibleProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets the duration of forward transition animations.
		/// </summary>
		/// <value>A <see cref="Duration"/> value.</value>
		public Duration ForwardProgressTransitionDuration {
			get { return (Duration) GetValue(ForwardProgressTransitionDurationProperty); }
			set { SetValue(ForwardProgressTransitionDurationProperty, value); }
		}

		/// <summary>
		/// Always returns a new instance of the WizardPage control.
		/// </summary>
		/// <returns>A new <see cref="WizardPage"/> instance.</returns>
		protected override DependencyObject GetContainerForItemOverride() {
			return new WizardPage();
		}
		
		/// <summary>
		/// Moves to the next page.
		/// </summary>
		public void GoToNextPage() {
			WizardCommands.NextPage.Execute(null, this);
		}
		
		/// <summary>
		/// Moves to specified page.
		/// </summary>
		/// <param name="page">The <see cref="WizardPage"/> object to move to.</param>
		public void GoToPage(WizardPage page) {
			WizardCommands.GoToPage.Execute(page, this);
		}
		
		/// <summary>
		/// Gets or sets whether the wizard Help button is enabled.
		/// </summary>
		/// <value><c>true</c> to enable the wizard button; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool HelpButtonEnabled {
			get { return (bool) GetValue(HelpButtonEnabledProperty); }
			set { SetValue(HelpButtonEnabledProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets the text that is displayed within the wizard Help button.
		/// </summary>
		/// <value>A string value.</value>
		[Localizability(LocalizationCategory.Text)]
		public string HelpButtonText {
			get { return (string) GetValue(HelpButtonTextProperty); }
			set { SetValue(HelpButtonTextProperty, value); }
		}
		
		/// <summary>
		/// Gets a value indicating whether the wizard Help button is visible.
		/// </summary>
		/// <value><c>true</c> to show the wizard button; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool HelpButtonVisible {
			get { return (bool) GetValue(HelpButtonVisibleProperty); }
			set { SetValue(HelpButtonVisibleProperty, value); }
		}

		/// <summary>
		/// Gets whether the control is hosted in a designer.
		/// </summary>
		internal bool InDesignMode {
			get { return DesignerProperties.GetIsInDesignMode(this); }
		}

		/// <summary>
		/// Gets or sets the minimum height of the interior page header.
		/// </summary>
		/// <value>A <see cref="double"/> value that represents the minimum height of the interior page header.</value>
		public double InteriorPageHeaderMinHeight {
			get { return (double) GetValue(InteriorPageHeaderMinHeightProperty); }
			set { SetValue(InteriorPageHeaderMinHeightProperty, value); }
		}

		/// <summary>
		/// Determines if the specified item is (or is eligible to be) its own container.
		/// </summary>
		/// <param name="item">The item to check.</param>
		/// <returns>
		/// <c>true</c> if the item is a WizardPage; otherwise, <c>false</c>.
		/// </returns>
		protected override bool IsItemItsOwnContainerOverride(object item) {
			return (item is WizardPage);
		}
		
		/// <summary>
		/// Gets or sets whether the wizard will update the window's DialogResult property.
		/// </summary>
		/// <value><c>true</c> to set the window's DialogResult and close it; otherwise, <c>false</c>. The default is <c>false</c>.</value>
		public bool IsWindowDialogResultUpdatingEnabled {
			get { return (bool) GetValue(IsWindowDialogResultUpdatingEnabledProperty); }
			set { SetValue(IsWindowDialogResultUpdatingEnabledProperty, value); }
		}

		/// <summary>
		/// Gets or sets whether wizard navigation commands are enabled.
		/// </summary>
		/// <value><c>true</c> to let the browse back and forward navigation commands move between pages; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool NavigationCommandsEnabled {
			get { return (bool) GetValue(NavigationCommandsEnabledProperty); }
			set { SetValue(NavigationCommandsEnabledProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets whether the Next button is enabled and provides access to it's internal value.
		/// </summary>
		public bool? NextButtonEnabled {
			get { return (bool?) GetValue(NextButtonEnabledProperty); }
			set { SetValue(NextButtonEnabledProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets the text that is displayed within the wizard Next button.
		/// </summary>
		/// <value>A string value.</value>
		[Localizability(LocalizationCategory.Text)]
		public string NextButtonText {
			get { return (string) GetValue(NextButtonTextProperty); }
			set { SetValue(NextButtonTextProperty, value); }
		}

		/// <summary>
		/// Gets a value indicating whether the wizard Next button is visible.
		/// </summary>
		/// <value><c>true</c> to show the wizard button; otherwise, <c>false</c>. The default is <c>true</c>.</value>
		public bool NextButtonVisible {
			get { return (bool) GetValue(NextButtonVisibleProperty); }
			set { SetValue(NextButtonVisibleProperty, value); }
		}
		
		/// <summary>
		/// Occurs when the control template is applied to this element.
		/// </summary>
		public override void OnApplyTemplate() {
			base.OnApplyTemplate();

			if (this.TransitionPresenter != null) this.TransitionPresenter.Content = this.SelectedPage;
			
			// Update buttons
			_OnWindowButtonsChanged();
		}
		
		/// <summary>
		/// Occurs when the <see cref="Cancel"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnCancel(RoutedEventArgs e) {
		}
		
		/// <summary>
		/// Returned an automation peer for <see cref="ItemsControl" />.
		/// </summary>
		/// <returns>
		/// A class that derives from <see cref="AutomationPeer" />.
		/// </returns>
		protected override AutomationPeer OnCreateAutomationPeer() {
			return new WizardAutomationPeer(this);
		}

		/// <summary>
		/// Occurs when the <see cref="Finish"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnFinish(RoutedEventArgs e) {
		}

		/// <summary>
		/// Occurs when the <see cref="Help"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnHelp(RoutedEventArgs e) {
		}

		/// <summary>
		/// Raises the Initialized event. This method is invoked whenever IsInitialized is set to true internally.
		/// </summary>
		/// <param name="e">The <see cref="EventArgs"/> that contains the event data.</param>
		protected override void OnInitialized(EventArgs e) {
			base.OnInitialized(e);
			
			// Hide all pages outside of design mode
			if (!this.InDesignMode) {
				foreach (WizardPage page in this.Items) page.Visibility = Visibility.Hidden;
			}
				
			// Ensure a page is selected
			if (SelectedIndex == -1) {
				if (this.Items.Count > 0) this.SelectedIndex = 0;
			}
		}

		/// <summary>
		/// Called when the <see cref="ItemsControl.Items" /> property changes.
		/// </summary>
		/// <param name="e">The <see cref="NotifyCollectionChangedEventArgs"/> that contains the event data.</param>
		protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e) {
			base.OnItemsChanged(e);
			
			switch (e.Action) {
				case NotifyCollectionChangedAction.Add:
					if (!this.InDesignMode) {
						foreach (object item in e.NewItems) {
							WizardPage page = (WizardPage)item;
							page.Visibility = Visibility.Hidden;
						}
					}
					
					// Ensure a page is selected
					if (this.Items.Count == 1) {
						WizardPage page = (WizardPage)this.Items[0];
						this.SelectedPage = page;
					}

					break;
				case NotifyCollectionChangedAction.Remove:
					// Ensure the page is updated
					if (this.SelectedIndex == -1) {
						int previousSelectionIndex = e.OldStartingIndex;
						if (previousSelectionIndex > this.Items.Count) previousSelectionIndex = 0;
						WizardPage page = this._GetAdjacentPage(previousSelectionIndex, false, true);
						if (page != null) page.IsSelected = true;
					}
					break;
			}
			
			return;
		}
		
		/// <summary>
		/// Occurs when the <see cref="PreviewCancel"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnPreviewCancel(RoutedEventArgs e) {
		}

		/// <summary>
		/// Occurs when the <see cref="PreviewFinish"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnPreviewFinish(RoutedEventArgs e) {
		}

		/// <summary>
		/// Occurs when the <see cref="PreviewHelp"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnPreviewHelp(RoutedEventArgs e) {
		}
		
		/// <summary>
		/// Occurs when the <see cref="PreviewSelectedPageChanged"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnPreviewSelectedPageChanged(WizardSelectedPageChangeEventArgs e) {
		}
		
		/// <summary>
		/// Occurs when the <see cref="PreviewSelectedPageChanging"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnPreviewSelectedPageChanging(WizardSelectedPageChangeEventArgs e) {
		}
		
		/// <summary>
		/// Occurs when the <see cref="SelectedPageChanged"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnSelectedPageChanged(WizardSelectedPageChangeEventArgs e) {
		}
		
		/// <summary>
		/// Occurs when the <see cref="SelectedPageChanging"/> event occurs.
		/// </summary>
		/// <param name="e">A <see cref="RoutedEventArgs"/> that contains the event data.</param>
		protected virtual void OnSelectedPageChanging(WizardSelectedPageChangeEventArgs e) {
		}
		
		/// <summary>
		/// Raises the VisualParentChanged event.
		/// </summary>
		/// <param name="oldParent">A dependency object that represents the old visual
		/// parent of this object, or null if the object did not have a parent
		/// in the visual tree.</param>
		protected override void OnVisualParentChanged(DependencyObject oldParent) {
			base.OnVisualParentChanged(oldParent);
			this.UpdateWindowTitle();  // Attempt to update the title again
			this._OnWindowButtonsChanged();

			return;
		}

		/// <summary>
		/// Gets the list of visited pages, in the order they were visited.
		/// </summary>
		/// <value>A <see cref="StringCollection"/> value.</value>
		internal StringCollection PageStack {
			get { return pageStack; }
		}

		/// <summary>
		/// Moves to the previous page.
		/// </summary>
		public void BacktrackToPreviousPage() {
			WizardCommands.PreviousPage.Execute(null, this);
		}

		/// <summary>
		/// Gets or sets the page sequence type.
		/// </summary>
		/// <value>A <see cref="WizardPageSequenceType"/> value.</value>
		public WizardPageSequenceType PageSequenceType {
			get {
				return (WizardPageSequenceType) GetValue(PageSequenceTypeProperty);
			}
			set {
				SetValue(PageSequenceTypeProperty, value);
			}
		}

		/// <summary>
		/// Gets or sets the index of the selected page.
		/// </summary>
		/// <value>An <see cref="System.Int32"/> value that indicates the index of the selected page.</value>
		public int SelectedIndex {
			get {
				return this.Items.IndexOf(this.SelectedPage);
			}
			set {
				if (value < this.Items.Count && value >= 0) this.SelectedPage = this.Items[value] as WizardPage;
				else this.SelectedPage = null;
			}
		}

		/// <summary>
		/// Gets or sets the selected page.
		/// </summary>
		/// <value>A <see cref="WizardPage"/> value that represents the selected page.</value>
		public WizardPage SelectedPage {
			get {
				return (WizardPage)GetValue(SelectedPageProperty);
			}
			set {
				SetValue(SelectedPageProperty, value);
			}
		}
		
		/// <summary>
		/// Sets the value of the <see cref="SelectedIndex"/> property of the wizard while also specifying new selection flags to use for the change operation.
		/// </summary>
		/// <param name="index">The page index value.</param>
		/// <param name="newSelectionFlags">The flags to use for the change operation.</param>
		[SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flags")]
		public void SetSelectedIndex(int index, WizardPageSelectionFlags newSelectionFlags) {
			this.selectionFlagsOverride = newSelectionFlags;
			this.SelectedIndex = index;
		}
		
		/// <summary>
		/// Sets the value of the <see cref="SelectedPage"/> property of the wizard while also specifying new selection flags to use for the change operation.
		/// </summary>
		/// <param name="page">The page to be set as the selected page.</param>
		/// <param name="newSelectionFlags">The flags to use for the change operation.</param>
		[SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flags")]
		public void SetSelectedPage(WizardPage page, WizardPageSelectionFlags newSelectionFlags) {
			this.selectionFlagsOverride = newSelectionFlags;
			this.SelectedPage = page;
		}
		
		/// <summary>
		/// Attempts to forcibly show the about window for this control. 
		/// </summary>
		public void ShowAboutWindow() {
			if (this.licenseToken != null) this.licenseToken.ShowAboutWindow();
		}

		/// <summary>
		/// Gets or sets the direction of animation for all pages.
		/// </summary>
		/// <value>A <see cref="TransitionDirection"/> value.</value>
		public TransitionDirection TransitionDefaultDirection {
			get { return (TransitionDirection) GetValue(TransitionDefaultDirectionProperty); }
			set { SetValue(TransitionDefaultDirectionProperty, value);}
		}

		/// <summary>
		/// Gets the transition presenter that displays the selected page.
		/// </summary>
		private TransitionPresenter TransitionPresenter {
			get { return GetTemplateChild(Wizard.PART_TransitionPresenter) as TransitionPresenter; }
		}

		/// <summary>
		/// Gets or sets the reference to the <see cref="TransitionSelector"/>.
		/// </summary>
		/// <value>A <see cref="TransitionSelector"/> value.</value>
		public TransitionSelector TransitionSelector {
			get { return (TransitionSelector) GetValue(TransitionSelectorProperty); }
			set { SetValue(TransitionSelectorProperty, value);}
		}
		
		/// <summary>
		/// Updates the Title property of the window that's hosting this wizard instance based on the current page.
		/// </summary>
		public void UpdateWindowTitle() {
			// Don't update the window in design mode
			if (InDesignMode) return;
			
			string title = this.WindowTitleBaseText;
			
			// Embellish the title if there is an active page
			if (this.SelectedPage != null && this.WindowTitleBehavior != WizardWindowTitleBehavior.None) {
				title = String.Empty;
				switch (this.WindowTitleBehavior) {
					case WizardWindowTitleBehavior.PageTitle:
						if (this.SelectedPage.Title != null) title = this.SelectedPage.Title;
						if (!String.IsNullOrEmpty(this.WindowTitleBaseText)) {
							// Only show the separator if there is a page title
							string separator = (!String.IsNullOrEmpty(title) ? " - " : String.Empty);
							title = this.WindowTitleBaseText + separator + title;
						}
						break;
					case WizardWindowTitleBehavior.PageCaption:
						if (this.SelectedPage.Caption != null) title = this.SelectedPage.Caption;
						if (!String.IsNullOrEmpty(this.WindowTitleBaseText)) {
							// Only show the separator if there is a page caption
							string separator = (!String.IsNullOrEmpty(title) ? " - " : String.Empty);
							title = this.WindowTitleBaseText + separator + title;
						}
						break;
					case WizardWindowTitleBehavior.Custom:
						title = String.Format(CultureInfo.CurrentCulture, this.WindowTitleCustomPageText, this.SelectedIndex + 1, this.Items.Count, this.SelectedPage.Title, this.SelectedPage.Caption, this.SelectedPage.Description);
						if (!String.IsNullOrEmpty(this.WindowTitleBaseText)) title = this.WindowTitleBaseText + title;
						break;
				}
			}
			
			this.WindowTitleText = title;

			// Update the host window title
			if (this.WindowTitleBehavior == WizardWindowTitleBehavior.None) return;
			Window parentWindow = this._GetParentWindow();
			if (parentWindow != null) parentWindow.Title = title;
		}

		/// <summary>
		/// Gets or sets which button on the Wizard should function as the Cancel button.
		/// </summary>
		/// <value>A <see cref="WizardWindowCancelButton"/> value that indicates which button on the Wizard should function as the Cancel button.</value>
		public WizardWindowCancelButton WindowCancelButton {
			get { return (WizardWindowCancelButton) GetValue(WindowCancelButtonProperty); }
			set { SetValue(WindowCancelButtonProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets which button on the Wizard should function as the Default button.
		/// </summary>
		/// <value>A <see cref="WizardWindowDefaultButton"/> value that indicates which button on the Wizard should function as the Default button.</value>
		public WizardWindowDefaultButton WindowDefaultButton {
			get { return (WizardWindowDefaultButton) GetValue(WindowDefaultButtonProperty); }
			set { SetValue(WindowDefaultButtonProperty, value); }
		}
		
		/// <summary>
		/// Gets the window title text created from concatenating the WindowTitleBaseText and information from the selected page.
		/// </summary>
		public string WindowTitleText {
			get { return (string) GetValue(WindowTitleTextProperty); }
			private set { SetValue(Wizard.WindowTitleTextPropertyKey, value); }
		}
		
		/// <summary>
		/// Gets or sets the base text used in the window title of the host window.
		/// </summary>
		[Localizability(LocalizationCategory.Title)]
		public string WindowTitleBaseText {
			get { return (string) GetValue(WindowTitleBaseTextProperty); }
			set { SetValue(WindowTitleBaseTextProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets an enumeration value that indicates how the window title should behave.
		/// </summary>
		public WizardWindowTitleBehavior WindowTitleBehavior {
			get { return (WizardWindowTitleBehavior) GetValue(WindowTitleBehaviorProperty); }
			set { SetValue(WindowTitleBehaviorProperty, value); }
		}

		/// <summary>
		/// Gets or sets the custom page text that is used when <see cref="WizardWindowTitleBehavior.Custom"/> is specified for the <see cref="WindowTitleBehavior"/> property.
		/// </summary>
		[Localizability(LocalizationCategory.Title)]
		public string WindowTitleCustomPageText {
			get { return (string) GetValue(WindowTitleCustomPageTextProperty); }
			set { SetValue(WindowTitleCustomPageTextProperty, value); }
		}
		
		private object _HandleGotFocus(object obj) {
			if (this.SelectedPage != null && this.IsKeyboardFocusWithin == false) this.SelectedPage.MoveFocus(new TraversalRequest(FocusNavigationDirection.First));
			return null;
		}
		#endregion
	}
}
