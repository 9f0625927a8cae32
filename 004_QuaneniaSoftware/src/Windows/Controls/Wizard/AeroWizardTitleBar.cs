using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Effects;

using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Wizard
{
	/// <summary>
	/// Represents a custom title bar for Aero windows.
	/// </summary>
	[TemplatePart(Name = "PART_Icon", Type = typeof(Image))]
	[TemplatePart(Name = "PART_Title", Type = typeof(TextBlock))]
	public class AeroWizardTitleBar : Control
	{

		#region Private Members
		private const string ChildIconName = "PART_Icon";
		private const string ChildTitleName = "PART_Title";

		private DateTime lastMouseDownTime = DateTime.MinValue;
		private Point lastMouseDownPosition;
		private WindowState lastWindowState;
		#endregion
		
		#region Static Fields

		/// <summary>
		/// Identifies the <see cref="AeroWizardTitleBar.Icon"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IconProperty = DependencyProperty.Register("Icon", typeof(ImageSource), typeof(AeroWizardTitleBar), new FrameworkPropertyMetadata(null, null, delegate(DependencyObject sender, object value) { return value; }));

		/// <summary>
		/// Identifies the <see cref="AeroWizardTitleBar.IsGlassActive"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty IsGlassActiveProperty = DependencyProperty.Register("IsGlassActive", typeof(bool), typeof(AeroWizardTitleBar), new FrameworkPropertyMetadata(false, new PropertyChangedCallback(
			delegate(DependencyObject sender, DependencyPropertyChangedEventArgs e)
			{
				AeroWizardTitleBar controlSender = (AeroWizardTitleBar)sender;
				if (!BrowserInteropHelper.IsBrowserHosted)
					controlSender.InternalUpdateAppearance();
			}
		)));

		/// <summary>
		/// Identifies the <see cref="AeroWizardTitleBar.Title"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(AeroWizardTitleBar), new FrameworkPropertyMetadata(null, null, delegate(DependencyObject sender, object value) { return value; }));

		#endregion

		#region Static Constructor

		/// <summary>
		/// Initializes the <see cref="AeroWizardTitleBar"/> class.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static AeroWizardTitleBar() {
			IsTabStopProperty.OverrideMetadata(typeof(AeroWizardTitleBar), new FrameworkPropertyMetadata(false));
			DefaultStyleKeyProperty.OverrideMetadata(typeof(AeroWizardTitleBar), new FrameworkPropertyMetadata(typeof(AeroWizardTitleBar)));
			FocusableProperty.OverrideMetadata(typeof(AeroWizardTitleBar), new FrameworkPropertyMetadata(false));
		}

		#endregion

		#region Private Properties

		/// <summary>
		/// Gets the icon part.
		/// </summary>
		/// <value>The icon part.</value>
		private Image IconControl {
			get { return GetTemplateChild(ChildIconName) as Image; }
		}
		
		/// <summary>
		/// Gets the title part.
		/// </summary>
		/// <value>The title part.</value>
		private TextBlock TitleControl {
			get { return GetTemplateChild(ChildTitleName) as TextBlock; }
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Handles mouse down events on the control.
		/// </summary>
		/// <param name="e">Information regarding the event.</param>
		private void DrawerTitleBar_OnMouseDown(MouseButtonEventArgs e) {
			Point mousePosition = e.GetPosition(this);
			Image iconPart = IconControl; // May be null
			if ((iconPart != null) && (iconPart.IsMouseOver)) {
				GlassWindow window = Window.GetWindow(this) as GlassWindow;
				if (window != null) {
					DateTime currentTime = DateTime.Now;
					TimeSpan howLong = currentTime.Subtract(lastMouseDownTime);
					if ((howLong.TotalMilliseconds < 500) &&
						(Math.Abs(lastMouseDownPosition.X - mousePosition.X) <= 2) &&
						(Math.Abs(lastMouseDownPosition.Y - mousePosition.Y) <= 2)) {
						// Double-click on the icon closes the window
						if (window.CanClose)
							window.Close();
					}
					else {
						// Single-click on the icon shows the system menu
						window.ShowSystemMenu(iconPart);
					}
				}
			}
			else if (e.ClickCount == 1) {
				// The first click starts the drag
				GlassWindow drawerWindow = Window.GetWindow(this) as GlassWindow;
				if (drawerWindow != null)
					drawerWindow.DragMove();
			}
			else if (e.ClickCount == 2) {
				// Double-click in general maximizes/restores the window
				GlassWindow drawerWindow = Window.GetWindow(this) as GlassWindow;
				if ((drawerWindow != null) && (drawerWindow.CanToggleMaximizedState))
					drawerWindow.ToggleMaximizedState();
			}

			lastMouseDownPosition = mousePosition;
			lastMouseDownTime = DateTime.Now;
		}

		/// <summary>
		/// Handles right mouse button up events on the control.
		/// </summary>
		/// <param name="e">Information regarding the event.</param>
		private void DrawerTitleBar_OnMouseRightButtonUp(MouseButtonEventArgs e) {
			GlassWindow window = Window.GetWindow(this) as GlassWindow;
			if (window != null)
				window.ShowSystemMenu(e.GetPosition(window));
		}

		/// <summary>
		/// Binds the glass state to the window.
		/// </summary>
		private void InternalBindLineUpProperties() {
			GlassWindow window = Window.GetWindow(this) as GlassWindow;
			if (window != null) {
				Binding binding = new Binding("IsGlassActive");
				binding.Source = window;
				binding.Mode = BindingMode.OneWay;
				SetBinding(IsGlassActiveProperty, binding);
			}
			else {
				BindingOperations.ClearBinding(this, IsGlassActiveProperty);
			}
		}

		/// <summary>
		/// Updates the appearance of the title control.
		/// </summary>
		private void InternalUpdateAppearance() {
			TextBlock titleControl = TitleControl;
			if (titleControl != null) {
				if (IsGlassActive) {
					if (lastWindowState == WindowState.Maximized) {
						Foreground = Brushes.White;
						titleControl.BitmapEffect = new OuterGlowBitmapEffect() { GlowColor = Colors.Black, GlowSize = 8 };
					}
					else {
						Foreground = Brushes.Black;
						titleControl.BitmapEffect = new OuterGlowBitmapEffect() { GlowColor = Colors.White, GlowSize = 8 };
					}
				}
				else {
					ClearValue(ForegroundProperty);
					titleControl.BitmapEffect = null;
				}
			}
		}

		/// <summary>
		/// Updates the appearance when the window state has changed.
		/// </summary>
		private void InternalVerifyWindowIsActive() {
			Window window = Window.GetWindow(this);
			if (window == null)
				return;

			// Determine the window state
			if (this.lastWindowState == window.WindowState)
				return;
			this.lastWindowState = window.WindowState;
			InternalUpdateAppearance();
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the icon to display in the title bar.
		/// </summary>
		/// <value>The icon to display in the title bar.</value>
		public ImageSource Icon {
			get { return (ImageSource)GetValue(IconProperty); }
			set { SetValue(IconProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets whether the glass border as to be displayed.
		/// </summary>
		/// <value>The state of whether the glass border is to be displayed.</value>
		public bool IsGlassActive {
			get { return (bool)GetValue(IsGlassActiveProperty); }
			set { SetValue(IsGlassActiveProperty, value); }
		}
		
		/// <summary>
		/// Gets or sets the title to display.
		/// </summary>
		/// <value>The title to display.</value>
		public string Title {
			get { return (string)GetValue(TitleProperty); }
			set { SetValue(TitleProperty, value); }
		}
		#endregion

		#region Overridden Methods

		/// <summary>
		/// Raises the <see cref="UIElement.MouseLeftButtonDown"/> routed event.
		/// </summary>
		/// <param name="e">Information regarding the event.</param>
		protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e) {
			base.OnMouseLeftButtonDown(e);

			if ((e.Handled) || (BrowserInteropHelper.IsBrowserHosted))
				return;
		
			DrawerTitleBar_OnMouseDown(e);
		}
		
		/// <summary>
		/// Raises the <see cref="UIElement.MouseRightButtonUp"/> routed event.
		/// </summary>
		/// <param name="e">Information regarding the event.</param>
		protected override void OnMouseRightButtonUp(MouseButtonEventArgs e) {
			base.OnMouseRightButtonUp(e);

			if ((e.Handled) || (BrowserInteropHelper.IsBrowserHosted))
				return;
		
			DrawerTitleBar_OnMouseRightButtonUp(e);
		}

		/// <summary>
		/// Applies the render size change.
		/// </summary>
		/// <param name="sizeInfo">The size information.</param>
		protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo) {
			base.OnRenderSizeChanged(sizeInfo);
			
			if (!BrowserInteropHelper.IsBrowserHosted)
				InternalVerifyWindowIsActive();
		}
		
		/// <summary>
		/// Applies the visual parent changed.
		/// </summary>
		/// <param name="oldParent">The old parent.</param>
		protected override void OnVisualParentChanged(DependencyObject oldParent) {
			base.OnVisualParentChanged(oldParent);

			if (!BrowserInteropHelper.IsBrowserHosted)
				InternalBindLineUpProperties();
		}
		#endregion

	}

}
