#define CODE_ANALYSIS

namespace QuaneniaSoftware.Windows.Controls.Ribbon
{
	#region Using Directives
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Windows;
	using System.Windows.Controls;
	using System.Windows.Controls.Primitives;
	using System.Windows.Data;
	using System.Windows.Input;
	using System.Windows.Interop;
	using System.Windows.Media;
	using System.Windows.Threading;
	using QuaneniaSoftware.Products;
	using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
	using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;
	using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
	using QuaneniaSoftware.Windows.Controls.Ribbon.Themes;
	using QuaneniaSoftware.Windows.Controls.Ribbon.UI;
	using QuaneniaSoftware.Windows.Media;
	using ThemeManager = QuaneniaSoftware.Windows.Themes.ThemeManager;
	using ResizeDirection = global::RibbonWindowInterop.ResizeDirection;
	using StackPanel = System.Windows.Controls.StackPanel;
	#endregion

	#region RibbonWindow

	/// <summary>Represents a window using the Ribbon user interface.</summary>
	[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
	[TemplatePart(Name = RibbonWindow.ApplicationIconName, Type = typeof(Image))]
	[TemplatePart(Name = RibbonWindow.TitleBarName, Type = typeof(StackPanel))]
	[TemplatePart(Name = RibbonWindow.TitleBarTextName, Type = typeof(RibbonWindowTitleBarText))]
	[TemplatePart(Name = RibbonWindow.TitleBarTextShadowName, Type = typeof(RibbonWindowTitleBarText))]
	[TemplatePart(Name = RibbonWindow.StatusBarName, Type = typeof(Grid))]
	public class RibbonWindow : Window
	{
		
		#region Constants
		private const string TitleBarName = "PART_TitleBar";
		private const string TitleBarTextName = "PART_TitleBarText";
		private const string TitleBarTextShadowName = "PART_TitleBarTextShadow";
		private const string ApplicationIconName = "PART_ApplicationIcon";
		private const string StatusBarName = "PART_StatusBar";

		private const string ResizeGripName = "PART_ResizeGrip";
		private const string StatusBarStyleResourceId = "StatusBarStyle";
		private const string TitleSeparator = " - ";
		private const string SystemThemeName = "SystemTheme";
		private const string ClassicThemeName = "ClassicTheme";
		private const string ClassicAlternateThemeName = "ClassicSystemTheme";

		private const int WM_SIZE = 0x0005;
		private const int WM_SETTEXT = 0x000C;
		private const int WM_GETMINMAXINFO = 0x0024;
		private const int WM_WINDOWPOSCHANGED = 0x0047;
		private const int WM_SETICON = 0x0080;
		private const int WM_NCCALCSIZE = 0x0083;
		private const int WM_NCHITTEST = 0x0084;
		private const int WM_NCACTIVATE = 0x0086;
		private const int WM_SIZING = 0x0214;
		private const int WM_EXITSIZEMOVE = 0x0232;
		private const int WM_DWMCOMPOSITIONCHANGED = 0x031E;
		#endregion
		
		#region Fields/Properties		
		private bool isThemeChangedHandlerAttached;
		private Point pointMouseDown;
		private Cursor resizeCursor;
		private Ribbon ribbon;
		private bool isSourceInitialized;
		private QuaneniaLicenseToken licenseToken;
		private bool isRibbonCollapsed = true;
		private DateTime lastMouseDown = DateTime.MinValue;
		private static readonly DependencyPropertyKey isGlassActivePropertyKey;
		private static readonly DependencyPropertyKey titleBarScaleTransformPropertyKey;
		private static readonly DependencyPropertyKey useClassicStylePropertyKey;
		/// <summary>Identifies the <see cref="ApplicationName"/> dependency property.</summary>
		public static readonly DependencyProperty ApplicationNameProperty;
		/// <summary>Identifies the <see cref="DocumentName"/> dependency property.</summary>
		public static readonly DependencyProperty DocumentNameProperty;
		/// <summary>Identifies the <see cref="CornerRadius"/> dependency property.</summary>
		public static readonly DependencyProperty CornerRadiusProperty;
		/// <summary>Identifies the <see cref="IsGlassActive"/> dependency property.</summary>
		public static readonly DependencyProperty IsGlassActiveProperty;
		/// <summary>Identifies the <see cref="IsGlassEnabled"/> dependency property.</summary>
		public static readonly DependencyProperty IsGlassEnabledProperty;
		/// <summary>Identifies the <see cref="IsTitleBarVisible"/> dependency property.</summary>
		public static readonly DependencyProperty IsTitleBarVisibleProperty;
		/// <summary>Identifies the <see cref="StatusBar"/> dependency property.</summary>
		public static readonly DependencyProperty StatusBarProperty;
		/// <summary>Identifies the <see cref="Theme"/> dependency property.</summary>
		public static readonly DependencyProperty ThemeProperty;
		/// <summary>Identifies the <see cref="TitleBarScaleTransform"/> dependency property.</summary>
		public static readonly DependencyProperty TitleBarScaleTransformProperty;
		/// <summary>Identifies the <see cref="UseClassicStyle"/> dependency property.</summary>
		public static readonly DependencyProperty UseClassicStyleProperty;
		#endregion

		#region Static Constructor
		/// <summary>Initializes static members of the <see cref="RibbonWindow"/> class.</summary>
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static RibbonWindow()
		{
			// Register all dependency properties
			isGlassActivePropertyKey = DependencyProperty.RegisterReadOnly("IsGlassActive", typeof(bool), typeof(RibbonWindow), new FrameworkPropertyMetadata(false, OnWindowGlassStateChanged));
			titleBarScaleTransformPropertyKey = DependencyProperty.RegisterReadOnly("TitleBarScaleTransform", typeof(ScaleTransform), typeof(RibbonWindow), new FrameworkPropertyMetadata(new ScaleTransform()));
			useClassicStylePropertyKey = DependencyProperty.RegisterReadOnly("UseClassicStyle", typeof(bool), typeof(RibbonWindow), new FrameworkPropertyMetadata(false));
			IsGlassActiveProperty = isGlassActivePropertyKey.DependencyProperty;
			TitleBarScaleTransformProperty = titleBarScaleTransformPropertyKey.DependencyProperty;
			UseClassicStyleProperty = useClassicStylePropertyKey.DependencyProperty;
			ApplicationNameProperty = DependencyProperty.Register("ApplicationName", typeof(string), typeof(RibbonWindow), new FrameworkPropertyMetadata((string)null, OnApplicationInformationPropertyChanged));
			DocumentNameProperty = DependencyProperty.Register("DocumentName", typeof(string), typeof(RibbonWindow), new FrameworkPropertyMetadata((string)null, OnDocumentInformationPropertyChanged));
			CornerRadiusProperty = DependencyProperty.Register("CornerRadius", typeof(CornerRadius), typeof(RibbonWindow), new FrameworkPropertyMetadata(new CornerRadius(5), OnGlassPropertyChanged));
			IsGlassEnabledProperty = DependencyProperty.Register("IsGlassEnabled", typeof(bool), typeof(RibbonWindow), new FrameworkPropertyMetadata(true, OnGlassPropertyChanged));
			IsTitleBarVisibleProperty = DependencyProperty.Register("IsTitleBarVisible", typeof(bool), typeof(RibbonWindow), new FrameworkPropertyMetadata(true, FrameworkPropertyMetadataOptions.AffectsMeasure | FrameworkPropertyMetadataOptions.AffectsArrange | FrameworkPropertyMetadataOptions.AffectsRender));
			StatusBarProperty = DependencyProperty.Register("StatusBar", typeof(Control), typeof(RibbonWindow), new FrameworkPropertyMetadata((Control)null, OnStatusBarChanged));
			ThemeProperty = ThemeManager.ThemeProperty.AddOwner(typeof(RibbonWindow));

			// Override metadata
			FrameworkElement.CursorProperty.OverrideMetadata(typeof(RibbonWindow), new FrameworkPropertyMetadata(null, null, CoerceCursor));
			FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RibbonWindow), new FrameworkPropertyMetadata(typeof(RibbonWindow)));
			ThemeManager.ThemeProperty.OverrideMetadata(typeof(RibbonWindow), new FrameworkPropertyMetadata(null, OnThemePropertyChanged));
			Window.ResizeModeProperty.OverrideMetadata(typeof(RibbonWindow), new FrameworkPropertyMetadata(OnResizeModeChanged));
			Window.WindowStyleProperty.OverrideMetadata(typeof(RibbonWindow), new FrameworkPropertyMetadata((PropertyChangedCallback)null, CoerceWindowStyle));

			// Force the injection of the theme dictionary when hosted in a browser
			if (BrowserInteropHelper.IsBrowserHosted)
				new RibbonAssemblyThemedResourceDictionaryRegistrar().Register();
		}
		#endregion
		
		#region Constructor

		/// <summary>
		/// Initializes a new instance of the <see cref="RibbonWindow"/> class.
		/// </summary>
		public RibbonWindow()
			: base()
		{
			AddHandler(FrameworkElement.LoadedEvent, new RoutedEventHandler(this.OnLoaded));
			AddHandler(FrameworkElement.UnloadedEvent, new RoutedEventHandler(this.OnUnloaded));

			this.CommandBindings.Add(new CommandBinding(RibbonCommands.CloseWindow, OnCloseWindowExecuted));
			this.CommandBindings.Add(new CommandBinding(RibbonCommands.MaximizeWindow, OnMaximizeWindowExecuted));
			this.CommandBindings.Add(new CommandBinding(RibbonCommands.MinimizeWindow, OnMinimizeWindowExecuted));
			this.CommandBindings.Add(new CommandBinding(RibbonCommands.RestoreWindow, OnRestoreWindowExecuted));

			this.UpdateStyle();
		}
		#endregion
		
		#region Command Handlers
		private void OnRibbonTitleBarArrangeRequested(object sender, RoutedEventArgs e)
		{
			this.ArrangeTitleBarTextAndShadow(this.ActualWidth);
		}

		private void OnCloseWindowExecuted(object sender, ExecutedRoutedEventArgs e)
		{
			e.Handled = true;
			this.Close();
		}
		private void OnMaximizeWindowExecuted(object sender, ExecutedRoutedEventArgs e)
		{
			e.Handled = true;
			this.WindowState = WindowState.Maximized;
		}
		private void OnMinimizeWindowExecuted(object sender, ExecutedRoutedEventArgs e)
		{
			e.Handled = true;
			this.WindowState = WindowState.Minimized;
		}
		private void OnRestoreWindowExecuted(object sender, ExecutedRoutedEventArgs e)
		{
			e.Handled = true;
			this.WindowState = WindowState.Normal;
		}
		#endregion

  		#region Non-Public Members

		#region ApplicationIcon
		/// <summary>Gets the application icon.</summary>
		internal Image ApplicationIcon
		{
			get { return (Image)this.GetTemplateChild(ApplicationIconName); }
		}
		#endregion

		#region ArrangeTitleBarTextAndShadow
		/// <summary>Arrange the title bar text and its shadow given the specified render width.</summary>
		/// <param name="renderWidth">The rendering width to use in determining the layout.</param>
		private void ArrangeTitleBarTextAndShadow(double renderWidth)
		{
			if (this.TitleBarText == null)
				return;

			// Release a ribbon that is no longer hosted by this window
			if ((this.ribbon != null) && (VisualTreeHelperExtended.GetAncestor(this.ribbon, typeof(RibbonWindow)) != this))
			{
				this.Dispatcher.BeginInvoke(DispatcherPriority.Background, new DispatcherOperationCallback(this.OnVerifyRibbonOwner), null);
				return;
			}

			ScaleTransform transform = new ScaleTransform();
			bool isApplicationButtonVisible = true;
			if (this.ribbon != null)
			{
				isApplicationButtonVisible = this.ribbon.IsApplicationButtonVisible;
				var generalTransform = this.ribbon.TransformToAncestor(this);
				var innerContentTransformedBounds = generalTransform.TransformBounds(new Rect(0, 0, 1, 1));
				transform = new ScaleTransform(innerContentTransformedBounds.Width, innerContentTransformedBounds.Height);
			}

			if ((transform.ScaleX != this.TitleBarScaleTransform.ScaleX) || (transform.ScaleY != this.TitleBarScaleTransform.ScaleY))
			{
				// The glass frame depends on the title bar scale, so extend it again afterwards
				if (this.IsGlassActive)
					this.Dispatcher.BeginInvoke(DispatcherPriority.Send, new DispatcherOperationCallback(this.OnExtendGlassFrame), null);

				this.TitleBarScaleTransform = transform;
			}
			renderWidth /= transform.ScaleX;

			this.isRibbonCollapsed = (this.ribbon == null) || (this.ribbon.IsCollapsed);

			// Compute our margin variables
			double iconSize;
			if (this.isRibbonCollapsed)
				iconSize = 20;
			else if (isApplicationButtonVisible)
				iconSize = 44;
			else
				iconSize = 0;

			double availableWidth = Math.Max(0, renderWidth - 8);
			double windowButtonsWidth = RibbonMeasurements.GetWindowButtonsWidth(this.IsGlassActive, this.ResizeMode);
			double textWidth = this.TitleBarText.IdealSize.Width;

			this.ApplicationIcon.Visibility = (this.isRibbonCollapsed ? Visibility.Visible : Visibility.Collapsed);

			double sideMargin = 4 + iconSize;
			double rightMargin = windowButtonsWidth + 4;

			// If the QAT is above, account for that width
			double qatWidth = 0;
			if ((!this.isRibbonCollapsed) && (this.ribbon != null) && (this.ribbon.QatAbove != null) && (this.ribbon.QuickAccessToolBarLocation == QuickAccessToolBarLocation.Above))
				qatWidth = this.ribbon.QatAbove.IdealWidth;

			// Check the space left and right of the first active contextual tab group
			bool anyContextsActive = false;
			bool reserveContextualSpace = true;
			Point contextualTabGroupLocation = new Point(renderWidth - rightMargin, renderWidth - rightMargin);
			if ((!this.isRibbonCollapsed) && (this.ribbon != null))
			{
				foreach (var contextualTabGroup in this.ribbon.ContextualTabGroups)
				{
					if (!contextualTabGroup.IsActive)
						continue;

					anyContextsActive = true;
					contextualTabGroupLocation = this.ribbon.ContextualTabGroupLocation;
					double leftSpace = contextualTabGroupLocation.X - sideMargin - qatWidth;
					double rightSpace = availableWidth - contextualTabGroupLocation.Y - rightMargin;
					reserveContextualSpace = (rightSpace < 50) || (leftSpace >= textWidth + 4) || (leftSpace >= rightSpace);
					break;
				}
			}

			double qatMaxWidth = contextualTabGroupLocation.X - sideMargin;
			if (reserveContextualSpace)
				qatMaxWidth -= 50;
			qatMaxWidth = Math.Max(0, qatMaxWidth);

			// Limit the QAT above the ribbon to the available space
			double rightBound = 0;
			if ((!this.isRibbonCollapsed) && (this.ribbon != null) && (this.ribbon.QatAbove != null) && (this.ribbon.QuickAccessToolBarLocation == QuickAccessToolBarLocation.Above) &&
				((this.WindowState != WindowState.Maximized) || (this.ribbon.QatAbove.ActualWidth != 0)))
			{
				this.ribbon.QatAbove.MaxWidth = Math.Max(30, qatMaxWidth);
				this.ribbon.QatAbove.InvalidateArrange();
				this.ribbon.QatAbove.UpdateLayout();
				rightBound = Math.Min(this.ribbon.QatAbove.IdealWidth, this.ribbon.QatAbove.MaxWidth) - 8;
			}
			sideMargin += rightBound;

			// Keep the bounds away from any contextual tabs
			if (anyContextsActive)
			{
				double leftSpace = contextualTabGroupLocation.X - sideMargin;
				double rightSpace = availableWidth - contextualTabGroupLocation.Y - rightMargin;
				if ((leftSpace >= textWidth + 4) || (leftSpace >= rightSpace))
					rightMargin = Math.Max(rightMargin, availableWidth - (contextualTabGroupLocation.X + 4));
				else if (availableWidth - contextualTabGroupLocation.Y > rightMargin)
					sideMargin = Math.Max(sideMargin, contextualTabGroupLocation.Y + 4);
			}

			// Center the title when there is enough room
			if ((!this.isRibbonCollapsed) && (!anyContextsActive) && (Math.Max(sideMargin, rightMargin) * 2 + textWidth < availableWidth))
			{
				sideMargin = 0;
				rightMargin = 0;
			}

			this.TitleBarText.Padding = new Thickness(sideMargin, (this.IsGlassActive ? -3 : 0), rightMargin, 0);
		}
		#endregion

		#region CoerceCursor
		private static object CoerceCursor(DependencyObject d, object value)
		{
			var window = d as RibbonWindow;
			
			if (window.resizeCursor != null)
				return window.resizeCursor;

			return value;
		}
		#endregion
		
		#region CoerceWindowStyle
		/// <summary>Coerces the window style value.</summary>
		/// <param name="d">A <see cref="DependencyObject"/>.</param>
		/// <param name="baseValue">A <see cref="Object"/> to coerce.</param>
		/// <returns>A <see cref="Object"/>.</returns>
		private static object CoerceWindowStyle(DependencyObject d, object baseValue)
		{
			RibbonWindow w = d as RibbonWindow;
			if (w != null)
			{
				if (w.IsGlassActive)
				{
					if ((w.ResizeMode == ResizeMode.CanResize) || (w.ResizeMode == ResizeMode.CanResizeWithGrip))
						return WindowStyle.SingleBorderWindow;
					else
						return WindowStyle.ThreeDBorderWindow;
				}
			}
			
			return baseValue;
		}
		#endregion

		#region ExtendGlassFrame
		/// <summary>Extends the glass frame into the title bar area.</summary>
		private void ExtendGlassFrame()
		{
			Point dpiScale = RibbonWindowInterop.GetDpiScale(this);
			RibbonWindowInterop.ExtendFrameIntoClientArea(this, new Thickness(0, (this.TitleBarScaleTransform.ScaleY * 24 + 8) * dpiScale.Y, 0, 0));
		}
		#endregion

		#region GetResizeDirection
		/// <summary>Gets the resize direction for the specified location.</summary>
		/// <param name="position">The location relative to the window.</param>
		/// <returns>The resize direction.</returns>
		private ResizeDirection GetResizeDirection(Point position)
		{
			if (this.WindowState != WindowState.Normal)
				return ResizeDirection.None;

			if ((this.ResizeMode != ResizeMode.CanResize) && (this.ResizeMode != ResizeMode.CanResizeWithGrip))
				return ResizeDirection.None;

			if ((position.X < 0) || (position.X >= this.ActualWidth) || (position.Y < 0) || (position.Y >= this.ActualHeight))
				return ResizeDirection.None;

			Size borderSize = new Size(4, 4);
			bool isOnBorder = (position.X < borderSize.Width) || (position.X >= this.ActualWidth - borderSize.Width) ||
				(position.Y < borderSize.Height) || (position.Y >= this.ActualHeight - borderSize.Height);

			if (isOnBorder)
			{
				if (!this.IsGlassActive)
				{
					// Left edge
					if ((position.X >= 0) && (position.X < borderSize.Width))
					{
						if ((position.Y >= 0) && (position.Y < borderSize.Height + 25))
							return ResizeDirection.TopLeft;
						if ((position.Y >= this.ActualHeight - borderSize.Height - 2) && (position.Y < this.ActualHeight))
							return ResizeDirection.BottomLeft;
						return ResizeDirection.Left;
					}

					// Right edge
					if ((position.X >= this.ActualWidth - borderSize.Width) && (position.X < this.ActualWidth))
					{
						if ((position.Y >= 0) && (position.Y < borderSize.Height + 25))
							return ResizeDirection.TopRight;
						if ((position.Y >= this.ActualHeight - borderSize.Height - 2) && (position.Y < this.ActualHeight))
							return ResizeDirection.BottomRight;
						return ResizeDirection.Right;
					}
				}

				if ((position.Y >= 0) && (position.Y < borderSize.Height))
					return ResizeDirection.Top;

				if ((!this.IsGlassActive) && (position.Y >= this.ActualHeight - borderSize.Height) && (position.Y < this.ActualHeight))
					return ResizeDirection.Bottom;
			}

			// Check for the resize grip in the lower right corner
			double gripWidth = (this.IsGlassActive ? 20 : 4);
			if (position.X < this.ActualWidth - SystemParameters.VerticalScrollBarWidth - gripWidth)
				return ResizeDirection.None;

			double gripHeight = (this.IsGlassActive ? this.TitleBarScaleTransform.ScaleY * 24 + 16 : 4);
			if (position.Y < this.ActualHeight - SystemParameters.HorizontalScrollBarHeight - gripHeight)
				return ResizeDirection.None;

			var directlyOver = Mouse.DirectlyOver as DependencyObject;
			if (directlyOver == null)
				return ResizeDirection.None;

			var control = VisualTreeHelperExtended.GetCurrentOrAncestor(directlyOver, typeof(Control)) as Control;
			if ((control != null) && (control.Name == ResizeGripName))
				return ResizeDirection.BottomRight;

			return ResizeDirection.None;
		}
		#endregion

		#region IsRibbonCollapsed
		/// <summary>Returns a value indicating whether the ribbon is in a collapsed state.</summary>
		/// <value>
		/// <c>true</c> if the ribbon is in a collapsed state; otherwise, <c>false</c>.
		/// </value>
		internal bool IsRibbonCollapsed
		{
			get { return this.isRibbonCollapsed; }
		}
		#endregion
		
		#region OnApplicationInformationPropertyChanged
		/// <summary>Called when the application information <see cref="DependencyProperty"/> value changes.</summary>
		/// <param name="dependencyObject">A <see cref="DependencyObject"/>.</param>
		/// <param name="e">A <see cref="DependencyPropertyChangedEventArgs"/> that contains information about the event.</param>
		private static void OnApplicationInformationPropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
		{
			var window = (RibbonWindow)dependencyObject;
			if (window.TitleBarText != null)
			{
				window.TitleBarText.InvalidateMeasure();
				window.TitleBarText.InvalidateArrange();
				window.TitleBarText.InvalidateVisual();
				window.TitleBarText.UpdateLayout();
			}
			if (window.TitleBarTextShadow != null)
			{
				window.TitleBarTextShadow.InvalidateMeasure();
				window.TitleBarTextShadow.InvalidateArrange();
				window.TitleBarTextShadow.InvalidateVisual();
				window.TitleBarTextShadow.UpdateLayout();
			}
			
			window.UpdateTitle();
		}
		#endregion

		#region OnCurrentThemeChanged
		private void OnCurrentThemeChanged(object sender, EventArgs e)
		{
			this.UpdateStyle();
		}
		#endregion
		
		#region OnDocumentInformationPropertyChanged
		/// <summary>Called when the document information <see cref="DependencyProperty"/> value changes.</summary>
		/// <param name="dependencyObject">A <see cref="DependencyObject"/>.</param>
		/// <param name="e">A <see cref="DependencyPropertyChangedEventArgs"/> that contains information about the event.</param>
		private static void OnDocumentInformationPropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
		{
			var window = (RibbonWindow)dependencyObject;
			if (window.TitleBarText != null)
			{
				window.TitleBarText.InvalidateMeasure();
				window.TitleBarText.InvalidateArrange();
				window.TitleBarText.InvalidateVisual();
				window.TitleBarText.UpdateLayout();
			}
			if (window.TitleBarTextShadow != null)
			{
				window.TitleBarTextShadow.InvalidateMeasure();
				window.TitleBarTextShadow.InvalidateArrange();
				window.TitleBarTextShadow.InvalidateVisual();
				window.TitleBarTextShadow.UpdateLayout();
			}
			
			window.UpdateTitle();
		}
		#endregion

		#region OnExtendGlassFrame
		private object OnExtendGlassFrame(object arg)
		{
			this.ExtendGlassFrame();
			return null;
		}
		#endregion
		
		#region OnGlassPropertyChanged
		/// <summary>Called when a glass related <see cref="DependencyProperty"/> value changes.</summary>
		/// <param name="d">A <see cref="DependencyObject"/>.</param>
		/// <param name="e">A <see cref="DependencyPropertyChangedEventArgs"/> that contains information about the event.</param>
		private static void OnGlassPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var window = (RibbonWindow)d;
			window.RefreshWithGlass(true);
		}
		#endregion
		
		#region OnLoaded
		private void OnLoaded(object sender, RoutedEventArgs e)
		{
			this.licenseToken = new QuaneniaSoftware.Products.Ribbon.RibbonLicenseToken(this);
		}
		#endregion

		#region OnResizeModeChanged
		private static void OnResizeModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			d.CoerceValue(Window.WindowStyleProperty);
		}
		#endregion

		#region OnStatusBarChanged
		/// <summary>Called when the status bar <see cref="DependencyProperty"/> value changes.</summary>
		/// <param name="d">A <see cref="DependencyObject"/>.</param>
		/// <param name="e">A <see cref="DependencyPropertyChangedEventArgs"/> that contains information about the event.</param>
		private static void OnStatusBarChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var window = (RibbonWindow)d;
			window.UpdateStatusBar(e.OldValue as StatusBar, e.NewValue as StatusBar);
		}
		#endregion
		
		#region OnThemePropertyChanged
		/// <summary>Called when the theme <see cref="DependencyProperty"/> value changes.</summary>
		/// <param name="dependencyObject">A <see cref="DependencyObject"/>.</param>
		/// <param name="e">A <see cref="DependencyPropertyChangedEventArgs"/> that contains information about the event.</param>
		private static void OnThemePropertyChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs e)
		{
			var ribbonWindow = (RibbonWindow)dependencyObject;
			ribbonWindow.UpdateStyle();
		}
		#endregion
		
		#region OnUnloaded
		private void OnUnloaded(object sender, RoutedEventArgs e)
		{
			if (this.licenseToken != null)
			{
				this.licenseToken.Dispose();
				this.licenseToken = null;
			}
		}
		#endregion

		#region OnVerifyRibbonOwner
		private object OnVerifyRibbonOwner(object arg)
		{
			if ((this.ribbon != null) && (VisualTreeHelperExtended.GetAncestor(this.ribbon, typeof(RibbonWindow)) != this))
				this.Ribbon = null;
			return null;
		}
		#endregion

		#region OnWindowGlassStateChanged
		private static void OnWindowGlassStateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			d.CoerceValue(Window.WindowStyleProperty);
		}
		#endregion

		#region RefreshWithGlass
		/// <summary>Refreshes the glass state of the window.</summary>
		/// <param name="invalidateLayout">Whether to update the layout afterwards.</param>
		private void RefreshWithGlass(bool invalidateLayout)
		{
			if (!this.isSourceInitialized)
				return;

			this.IsGlassActive = (this.IsGlassEnabled && RibbonWindowInterop.IsCompositionEnabled());

			if (this.ribbon != null)
				this.ribbon.IsGlassActive = this.IsGlassActive;

			if (this.IsGlassActive)
				this.ExtendGlassFrame();
			else
				RibbonWindowInterop.ResetFrame(this);

			if ((!invalidateLayout) || (this.ribbon == null))
				return;

			this.InvalidateMeasure();
			this.InvalidateArrange();
			this.InvalidateVisual();
			this.UpdateLayout();
			this.ribbon.UpdateGlassLayout();
		}
		#endregion
		
		#region Ribbon
		/// <summary>Gets the <see cref="Ribbon"/> hosted by this <see cref="RibbonWindow"/>.</summary>
		internal Ribbon Ribbon
		{
 			get { return this.ribbon; }
		  	set
			{
				if (this.ribbon == value) return;
				
				if (this.ribbon != null)
					this.ribbon.TitleBarArrangeRequested -= OnRibbonTitleBarArrangeRequested;
				
				this.ribbon = value;
				
				if (this.ribbon != null)
				{
					this.ribbon.IsGlassActive = this.IsGlassActive;
					this.ribbon.IsRibbonWindowMaximized = (this.WindowState == WindowState.Maximized);
					this.ribbon.TitleBarArrangeRequested += OnRibbonTitleBarArrangeRequested;
				}
			}
		}
		#endregion
		
		#region StatusBarControl
		/// <summary>
		/// Gets the status bar control.
		/// </summary>
		private Grid StatusBarControl
		{
			get { return (Grid)this.GetTemplateChild(StatusBarName); }
		}
		#endregion

		#region TitleBar

		/// <summary>Gets the title bar.</summary>
		internal StackPanel TitleBar
		{	
			get { return (StackPanel)this.GetTemplateChild(TitleBarName); }
		}
		#endregion
		
		#region TitleBarText
		/// <summary>
		/// Gets the title bar text.
		/// </summary>
		private RibbonWindowTitleBarText TitleBarText
		{
			get { return (RibbonWindowTitleBarText)this.GetTemplateChild(TitleBarTextName); }
		}
		#endregion

		#region TitleBarTextShadow
		/// <summary>Gets the title bar text shadow.</summary>
		private RibbonWindowTitleBarText TitleBarTextShadow
		{
			get { return (RibbonWindowTitleBarText)this.GetTemplateChild(TitleBarTextShadowName); }
		}
		#endregion

		#region UpdateBottomClipBounds
		/// <summary>Updates the bottom clip bounds.</summary>
		private void UpdateBottomClipBounds()
		{
			FrameworkElement barBorder = this.StatusBarControl;
			if (barBorder == null)
				return;
			
			if ((this.CornerRadius == new CornerRadius(0)) || (this.WindowState == WindowState.Maximized) || (this.IsGlassActive))
				barBorder.Clip = null;
			else
				barBorder.Clip = new RectangleGeometry(new Rect(0, -3, barBorder.ActualWidth, barBorder.ActualHeight + 3), 4, 4);
		}
		#endregion

		#region UpdateStatusBar
		/// <summary>Updates the logical tree and style of the status bar.</summary>
		/// <param name="oldStatusBar">The old status bar.</param>
		/// <param name="newStatusBar">The new status bar.</param>
		private void UpdateStatusBar(StatusBar oldStatusBar, StatusBar newStatusBar)
		{
			if (oldStatusBar != null)
				this.RemoveLogicalChild(oldStatusBar);

			if (newStatusBar == null)
				return;

			if (!BindingOperations.IsDataBound(newStatusBar, FrameworkElement.StyleProperty))
			{
				Style style = (Style)this.TryFindResource(new ComponentResourceKey(typeof(Ribbon), StatusBarStyleResourceId));
				if (style != null)
				{
					Binding b = new Binding();
					b.Source = style;
					BindingOperations.SetBinding(newStatusBar, FrameworkElement.StyleProperty, b);
				}
			}

			this.AddLogicalChild(newStatusBar);
		}
		#endregion
		
		#region UpdateStyle
		private void UpdateStyle()
		{
			string theme = ThemeManager.GetTheme(this);
			if (theme == null)
				theme = ThemeManager.CurrentTheme;

			bool localStyle;
			if ((theme == null) || (theme == SystemThemeName))
			{
				// Follow the operating system theme
				var value = this.TryFindResource(RibbonCommonDictionary.IsClassicSystemThemeKey);
				localStyle = ((value is bool) && (bool)value);
			}
			else
				localStyle = ((theme == ClassicThemeName) || (theme == ClassicAlternateThemeName));

			if (this.UseClassicStyle == localStyle)
				return;
			
			this.UseClassicStyle = localStyle;
			this.ArrangeTitleBarTextAndShadow(this.ActualWidth);
		}
		#endregion

		#region UpdateTitle
		/// <summary>Updates the window title from the document and application names.</summary>
		private void UpdateTitle()
		{
			string documentText = string.Empty;
			if (!string.IsNullOrEmpty(this.DocumentName))
				documentText = this.DocumentName + (string.IsNullOrEmpty(this.ApplicationName) ? string.Empty : TitleSeparator);

			this.Title = documentText + this.ApplicationName;
			this.ArrangeTitleBarTextAndShadow(this.ActualWidth);
		}
		#endregion

		#region WndProc
		private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
		{
			switch (msg)
			{
				case WM_SIZE:
					return RibbonWindowInterop.OnSize(this, hwnd, wParam);
				case WM_SETTEXT:
				case WM_SETICON:
					return RibbonWindowInterop.OnSetTextOrIcon(hwnd, msg, wParam, lParam, ref handled);
				case WM_GETMINMAXINFO:
					return RibbonWindowInterop.OnGetMinMaxInfo(this, hwnd, lParam, ref handled);
				case WM_WINDOWPOSCHANGED:
					return RibbonWindowInterop.OnWindowPosChanged(this);
				case WM_NCCALCSIZE:
					return RibbonWindowInterop.OnNcCalcSize(this, wParam, lParam, ref handled);
				case WM_NCHITTEST:
					return RibbonWindowInterop.OnNcHitTest(this, hwnd, wParam, lParam, ref handled);
				case WM_NCACTIVATE:
					return RibbonWindowInterop.OnNcActivate(hwnd, wParam, ref handled);
				case WM_SIZING:
					return RibbonWindowInterop.OnSizing(this, lParam);
				case WM_EXITSIZEMOVE:
					return RibbonWindowInterop.OnExitSizeMove(this);
				case WM_DWMCOMPOSITIONCHANGED:
					this.RefreshWithGlass(true);
					break;
			}

			return IntPtr.Zero;
		}
		#endregion

		#endregion

		#region Public Properties

		#region ApplicationName
		/// <summary>Gets or sets the application name shown in the title bar.</summary>
		[Localizability(LocalizationCategory.Title)]
		public string ApplicationName
		{
			get { return (string)this.GetValue(ApplicationNameProperty); }
			set { this.SetValue(ApplicationNameProperty, value); }
		}
		#endregion

		#region CornerRadius
		/// <summary>Gets or sets the corner radius of the window.</summary>
		public CornerRadius CornerRadius
		{
			get { return (CornerRadius)this.GetValue(CornerRadiusProperty); }
			set { this.SetValue(CornerRadiusProperty, value); }
		}
		#endregion

		#region DocumentName
		/// <summary>Gets or sets the document name shown in the title bar.</summary>
		[Localizability(LocalizationCategory.Title)]
		public string DocumentName
		{
			get { return (string)this.GetValue(DocumentNameProperty); }
			set { this.SetValue(DocumentNameProperty, value); }
		}
		#endregion

		#region IsGlassActive
		/// <summary>Gets a value indicating whether glass is currently active.</summary>
		public bool IsGlassActive
		{
			get { return (bool)this.GetValue(IsGlassActiveProperty); }
			private set { this.SetValue(isGlassActivePropertyKey, value); }
		}
		#endregion

		#region IsGlassEnabled
		/// <summary>Gets or sets a value indicating whether glass may be used.</summary>
		public bool IsGlassEnabled
		{
			get { return (bool)this.GetValue(IsGlassEnabledProperty); }
			set { this.SetValue(IsGlassEnabledProperty, value); }
		}
		#endregion

		#region IsTitleBarVisible
		/// <summary>Gets or sets a value indicating whether the title bar is visible.</summary>
		public bool IsTitleBarVisible
		{
			get { return (bool)this.GetValue(IsTitleBarVisibleProperty); }
			set { this.SetValue(IsTitleBarVisibleProperty, value); }
		}
		#endregion

		#region StatusBar
		/// <summary>Gets or sets the status bar hosted by the window.</summary>
		public Control StatusBar
		{
			get { return (Control)this.GetValue(StatusBarProperty); }
			set { this.SetValue(StatusBarProperty, value); }
		}
		#endregion

		#region Theme
		/// <summary>Gets or sets the theme of the window.</summary>
		[Localizability(LocalizationCategory.NeverLocalize)]
		public string Theme
		{
			get { return (string)this.GetValue(ThemeProperty); }
			set { this.SetValue(ThemeProperty, value); }
		}
		#endregion
		
	  	#region TitleBarScaleTransform
		/// <summary>Returns the scale matrix to apply to the title bar.</summary>
		public ScaleTransform TitleBarScaleTransform
		{
			get { return (ScaleTransform)this.GetValue(TitleBarScaleTransformProperty); }
			private set { this.SetValue(titleBarScaleTransformPropertyKey, value); }
		}
		#endregion
		
		#region UseClassicStyle
		/// <summary>Returns a value indicating whether to use classic styling.</summary>
		public bool UseClassicStyle
		{
			get { return (bool)this.GetValue(UseClassicStyleProperty); }
			private set { this.SetValue(useClassicStylePropertyKey, value); }
		}
		#endregion

		#endregion
		
		#region Protected Overrides

		#region ArrangeOverride
		/// <summary>
		/// Arranges the children given the specified size.
		/// </summary>
		/// <param name="arrangeBounds">The rectangular space available to arrange the content into.</param>
		/// <returns>The calculated rectangle space.</returns>
		protected override Size ArrangeOverride(Size arrangeBounds)
		{
			var windowInteropMargin = RibbonWindowInterop.GetDpiScale(this);
			bool isGlassEnabled = (this.IsGlassEnabled && RibbonWindowInterop.IsCompositionEnabled());

			double captionHeight = Math.Ceiling((int)SystemParameters.WindowCaptionHeight * windowInteropMargin.Y);
			double borderHeight = Math.Ceiling((int)SystemParameters.ResizeFrameHorizontalBorderHeight * windowInteropMargin.Y);
			// Use a different calculation for ThreeDBorder windows
			if (this.WindowStyle == WindowStyle.ThreeDBorderWindow)
				borderHeight = 5;
			double windowBorderHeight = borderHeight + captionHeight;

			if (isGlassEnabled)
				arrangeBounds.Height += windowBorderHeight / windowInteropMargin.Y;

			this.ArrangeTitleBarTextAndShadow(arrangeBounds.Width);
			var returnValue = base.ArrangeOverride(arrangeBounds);
			this.UpdateBottomClipBounds();

			if (isGlassEnabled)
				returnValue.Height -= windowBorderHeight / windowInteropMargin.Y;
			
			return returnValue;
		}
		#endregion

		#region LogicalChildren
		/// <summary>Gets an enumerator for the logical children of the window.</summary>
		protected override IEnumerator LogicalChildren
		{
			get
			{
				IList children = new List<object>();
				IEnumerator baseChildren = base.LogicalChildren;
				if (baseChildren != null)
				{
					baseChildren.Reset();
					while (baseChildren.MoveNext())
						children.Add(baseChildren.Current);
				}

				if (this.StatusBar != null)
					children.Add(this.StatusBar);

				if (children.Count <= 0)
					return null;

				return children.GetEnumerator();
			}
		}
		#endregion

		#region MeasureOverride
		/// <summary>
		/// Measures the children given the specified size.
		/// </summary>
		/// <param name="availableSize">The available size.</param>
		/// <returns>The desired size.</returns>
		protected override Size MeasureOverride(Size availableSize)
		{
			var windowInteropMargin = RibbonWindowInterop.GetDpiScale(this);
			bool isGlassEnabled = (this.IsGlassEnabled && RibbonWindowInterop.IsCompositionEnabled());

			double captionHeight = Math.Ceiling((int)SystemParameters.WindowCaptionHeight * windowInteropMargin.Y);
			double borderHeight = Math.Ceiling((int)SystemParameters.ResizeFrameHorizontalBorderHeight * windowInteropMargin.Y);
			// Use a different calculation for ThreeDBorder windows
			if (this.WindowStyle == WindowStyle.ThreeDBorderWindow)
				borderHeight = 5;
			double windowBorderHeight = borderHeight + captionHeight;

			if (isGlassEnabled)
				availableSize.Height += windowBorderHeight / windowInteropMargin.Y;

			var returnValue = base.MeasureOverride(availableSize);

			if (isGlassEnabled)
				returnValue.Height -= windowBorderHeight / windowInteropMargin.Y;

			return returnValue;
		}
		#endregion

		#region OnActivated
		/// <summary>Called when this object is activated.</summary>
		/// <param name="e">An <see cref="EventArgs"/> that contains information about the event.</param>
		protected override void OnActivated(EventArgs e)
		{
			base.OnActivated(e);
			if (this.ribbon != null)
				this.ribbon.IsWindowActive = true;
		}
		#endregion

		#region OnApplyTemplate
		/// <summary>
		/// Builds the visual tree for the <see cref="RibbonWindow"/> when a new template is applied.
		/// </summary>
		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();
			this.UpdateTitle();
		}
		#endregion
		
		#region OnDeactivated
		/// <summary>Called when this object is deactivated.</summary>
		/// <param name="e">An <see cref="EventArgs"/> that contains information about the event.</param>
		protected override void OnDeactivated(EventArgs e)
		{
			base.OnDeactivated(e);
			if (this.ribbon != null)
				this.ribbon.IsWindowActive = false;
		}
		#endregion

		#region OnMouseDown
		/// <summary>
		/// Invoked before <see cref="E:System.Windows.Controls.Control.MouseDown"/> occurs.
		/// </summary>
		/// <param name="e">The event data.</param>
		protected override void OnMouseDown(MouseButtonEventArgs e)
		{
			base.OnMouseDown(e);
			if (e.Handled)
				return;

			if (e.ChangedButton != MouseButton.Left)
				return;

			var isTitleBarMouseOver = this.TitleBar.IsMouseOver;
			var handled = false;

			if ((!isTitleBarMouseOver) && (this.ribbon != null))
			{
				foreach (var contextualTabGroup in this.ribbon.ContextualTabGroups)
				{
					if (!contextualTabGroup.IsActive) continue;
					if (!VisualTreeHelperExtended.IsMouseOver(contextualTabGroup, e)) continue;

					handled = true;
					break;
				}
			}

			if ((!isTitleBarMouseOver) && (!handled))
				return;

			e.Handled = true;
			var position = e.GetPosition(this);

			// Attempt to toggle maximize
			if ((this.ResizeMode == ResizeMode.CanResize) || (this.ResizeMode == ResizeMode.CanResizeWithGrip))
			{
				var diff = DateTime.Now.Subtract(this.lastMouseDown);
				if ((diff.TotalMilliseconds < 500) && (Math.Abs(this.pointMouseDown.X - position.X) <= 2) && (Math.Abs(this.pointMouseDown.Y - position.Y) <= 2))
				{
					this.WindowState = (this.WindowState == WindowState.Maximized ? WindowState.Normal : WindowState.Maximized);
					this.lastMouseDown = DateTime.Now;
					return;
				}
			}

			this.pointMouseDown = e.GetPosition(this);
			if (isTitleBarMouseOver)
				this.DragMove();

			this.lastMouseDown = DateTime.Now;
		}
		#endregion

		#region OnMouseMove
		/// <summary>
		/// Invoked before <see cref="E:System.Windows.Controls.Control.MouseMove"/> occurs.
		/// </summary>
		/// <param name="e">The event data.</param>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			
			if (e.Handled)
				return;

			if (this.WindowState != WindowState.Maximized)
				return;

			if (!RibbonWindowInterop.CanDragFromMaximized())
				return;
			
			Point currentPos = e.GetPosition(this);

			if (e.LeftButton != MouseButtonState.Pressed)
				return;

			if ((this.ResizeMode != ResizeMode.CanResize) && (this.ResizeMode != ResizeMode.CanResizeWithGrip))
				return;

			if ((Math.Abs(this.pointMouseDown.X - currentPos.X) > 2) || (Math.Abs(this.pointMouseDown.Y - currentPos.Y) > 2))
				return;

			// Restore the window under the mouse
			var ptDraggedPoint = this.PointToScreen(currentPos);

			ptDraggedPoint.X -= Math.Round(this.Width / 2);
			ptDraggedPoint.Y -= Math.Round(SystemParameters.CaptionHeight / 2);
			
			this.WindowState = WindowState.Normal;
			this.Left = ptDraggedPoint.X;
			this.Top = ptDraggedPoint.Y;
	
			// Drag the window around
			this.DragMove();
		}
		#endregion
		
		#region OnMouseUp
		/// <summary>
		/// Invoked before <see cref="E:System.Windows.Controls.Control.MouseUp"/> occurs.
		/// </summary>
		/// <param name="e">The event data.</param>
		protected override void OnMouseUp(MouseButtonEventArgs e)
		{
			base.OnMouseUp(e);
			if (e.Handled)
				return;
			
			// Handle the system menu
			if ((e.ChangedButton == MouseButton.Right) && (this.TitleBar.IsMouseOver))
			{
				e.Handled = true;
				
				// Compute the proper handle
				IntPtr sourceWindowHandle = new System.Windows.Interop.WindowInteropHelper(this).Handle;
				
				// Compute the position
				var pointToScreen = this.PointToScreen(e.GetPosition(this));
				
				// Display the menu
				RibbonWindowInterop.ShowSystemMenu(sourceWindowHandle, pointToScreen);
			}
		}
		#endregion
		
		#region OnPreviewMouseLeftButtonDown
		/// <summary>
		/// Invoked before <see cref="E:System.Windows.UIElement.PreviewMouseLeftButtonDown"/> occurs.
		/// </summary>
		/// <param name="e">The event data.</param>
		protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
		{
			ResizeDirection resizeDirection = this.GetResizeDirection(e.GetPosition(this));
			if (resizeDirection != ResizeDirection.None)
			{
				RibbonWindowInterop.BeginResize(this, resizeDirection);
				e.Handled = true;
			}
			
			base.OnPreviewMouseLeftButtonDown(e);
		}
		#endregion
		
		#region OnPreviewMouseMove
		/// <summary>
		/// Invoked before <see cref="E:System.Windows.Controls.Control.PreviewMouseMove"/> occurs.
		/// </summary>
		/// <param name="e">The event data.</param>
		protected override void OnPreviewMouseMove(MouseEventArgs e)
		{
			if ((e.LeftButton == MouseButtonState.Released) && (e.RightButton == MouseButtonState.Released))
			{
				ResizeDirection resizeDirection = this.GetResizeDirection(e.GetPosition(this));
				switch (resizeDirection)
				{
					case ResizeDirection.Left:
					case ResizeDirection.Right:
						if (this.resizeCursor != System.Windows.Input.Cursors.SizeWE)
						{
							this.resizeCursor = System.Windows.Input.Cursors.SizeWE;
							this.CoerceValue(CursorProperty);
						}
						e.Handled = true;
						break;
					
					case ResizeDirection.Top:
					case ResizeDirection.Bottom:
						if (this.resizeCursor != System.Windows.Input.Cursors.SizeNS)
						{
							this.resizeCursor = System.Windows.Input.Cursors.SizeNS;
							this.CoerceValue(CursorProperty);
						}
						e.Handled = true;
						break;
					
					case ResizeDirection.BottomLeft:
					case ResizeDirection.TopRight:
						if (this.resizeCursor != System.Windows.Input.Cursors.SizeNESW)
						{
							this.resizeCursor = System.Windows.Input.Cursors.SizeNESW;
							this.CoerceValue(CursorProperty);
						}
						e.Handled = true;
						break;
					
					case ResizeDirection.BottomRight:
					case ResizeDirection.TopLeft:
						if (this.resizeCursor != System.Windows.Input.Cursors.SizeNWSE)
						{
							this.resizeCursor = System.Windows.Input.Cursors.SizeNWSE;
							this.CoerceValue(CursorProperty);
						}
						e.Handled = true;
						break;
					
					default:
						if (this.resizeCursor != null)
						{
							this.resizeCursor = null;
							this.CoerceValue(CursorProperty);
						}
						break;
				}
			}
			
			base.OnPreviewMouseMove(e);
		}
		#endregion

		#region OnPropertyChanged
		/// <summary>
		/// Called when a specified property has changed.
		/// </summary>
		/// <param name="e">The event data.</param>
		protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
		{
			base.OnPropertyChanged(e);

			if (e.Property == IsVisibleProperty)
			{
				// Only listen for theme changes while the window is visible
				bool isVisible = true.Equals(e.NewValue);
				if (isVisible)
				{
					if (!this.isThemeChangedHandlerAttached)
					{
						this.isThemeChangedHandlerAttached = true;
						ThemeManager.CurrentThemeChanged += new EventHandler(this.OnCurrentThemeChanged);
					}
				}
				else if (this.isThemeChangedHandlerAttached)
				{
					this.isThemeChangedHandlerAttached = false;
					ThemeManager.CurrentThemeChanged -= new EventHandler(this.OnCurrentThemeChanged);
				}
			}
			else if (e.Property == Window.ResizeModeProperty)
				RibbonWindowInterop.UpdateFrame(this);
		}
		#endregion

		#region OnSourceInitialized
		/// <summary>Called when the source is initialized.</summary>
		/// <param name="e">An <see cref="EventArgs"/> that contains information about the event.</param>
		protected override void OnSourceInitialized(EventArgs e)
		{
			base.OnSourceInitialized(e);
			
			this.isSourceInitialized = true;

			var windowHandle = new System.Windows.Interop.WindowInteropHelper(this).Handle;
			System.Windows.Interop.HwndSource.FromHwnd(windowHandle).AddHook(this.WndProc);

			if ((this.IsGlassActive) && (this.WindowStyle != WindowStyle.None))
				this.WindowStyle = WindowStyle.None;

			this.RefreshWithGlass(true);
			RibbonWindowInterop.UpdateFrame(this);
			this.UpdateStyle();
		}
		#endregion
		
		#region OnStateChanged
		/// <summary>
		/// Raises the <see cref="Window.StateChanged"/> event.
		/// </summary>
		/// <param name="e">An <see cref="EventArgs"/> instance containing event data.</param>
		protected override void OnStateChanged(EventArgs e)
		{
			base.OnStateChanged(e);
			if (this.ribbon != null)
				this.ribbon.IsRibbonWindowMaximized = (this.WindowState == WindowState.Maximized);
			RibbonWindowInterop.UpdateFrame(this);
		}
		#endregion

		#endregion

		#region Public Methods

		#region ShowAboutWindow
		/// <summary>Displays the about window.</summary>
		public void ShowAboutWindow()
		{
			this.licenseToken?.ShowAboutWindow();
		}
		#endregion

		#endregion
	}
	#endregion
}
