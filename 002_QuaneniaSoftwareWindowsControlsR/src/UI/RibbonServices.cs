// Services of the QuaneniaSoftware.Windows.Controls.Ribbon.UI namespace that the ribbon's controls use;
// the ribbon's source lacks them, and lacks the members added here to the services it has.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Input;
using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.UI {

	/// <summary>Why a popup closed.</summary>
	internal enum PopupCloseReason {
		Unknown,
		ControlClick,
	}

	/// <summary>A control that opens a popup, told by <see cref="PopupControlService"/> when the popup opens and closes.</summary>
	internal interface IPopupControl {
		bool IsPopupOpen { get; set; }
		bool PerformingExternalPopupOpen { get; set; }
		PopupCloseReason PopupCloseReason { get; set; }
		bool PopupClosedEventHandled { get; set; }
		bool PopupOpeningEventHandled { get; set; }
		Popup PopupPart { get; }
		Thumb ResizeGrip { get; }
		void OnPopupClosed();
		void OnPopupOpened();
		bool OnPopupOpening();
	}

	/// <summary>Calculates where a key tip is placed relative to its element.</summary>
	public delegate Point CustomKeyTipPlacementCallback(Size keyTipSize, UIElement placementTarget, Point offset);

	/// <summary>The element whose open popup holds another element.</summary>
	internal sealed class PopupOwner {
		private readonly DependencyObject element;

		internal PopupOwner(DependencyObject element) {
			this.element = element;
		}

		internal bool IsPopupOpen() {
			return true.Equals(this.element.GetValue(PopupControlService.IsPopupOpenProperty));
		}
	}

	/// <summary>Tracks the open popups of the ribbon's controls.</summary>
	public class PopupControlService {
		private static readonly PopupControlService current = new PopupControlService();
		private readonly List<DependencyObject> openPopups = new List<DependencyObject>();

		public static readonly RoutedEvent PopupClosedEvent = EventManager.RegisterRoutedEvent("PopupClosed", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(PopupControlService));
		public static readonly RoutedEvent PopupOpenedEvent = EventManager.RegisterRoutedEvent("PopupOpened", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(PopupControlService));
		public static readonly RoutedEvent PopupOpeningEvent = EventManager.RegisterRoutedEvent("PopupOpening", RoutingStrategy.Bubble, typeof(EventHandler<CancelRoutedEventArgs>), typeof(PopupControlService));

		public static readonly DependencyProperty HasPopupProperty = DependencyProperty.RegisterAttached("HasPopup", typeof(bool), typeof(PopupControlService), new FrameworkPropertyMetadata(false));
		public static readonly DependencyProperty IsPopupOpenProperty = DependencyProperty.RegisterAttached("IsPopupOpen", typeof(bool), typeof(PopupControlService), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnIsPopupOpenPropertyChanged, CoerceIsPopupOpen));
		public static readonly DependencyProperty StaysOpenOnClickProperty = DependencyProperty.RegisterAttached("StaysOpenOnClick", typeof(bool), typeof(PopupControlService), new FrameworkPropertyMetadata(false));

		private PopupControlService() {
		}

		internal static PopupControlService Current {
			get { return current; }
		}

		/// <summary>Gets the most recently opened popup owner that is still open.</summary>
		internal DependencyObject TopmostPopupAnchor {
			get { return this.openPopups.LastOrDefault(); }
		}

		/// <summary>Ensures that the service's events and properties are registered.</summary>
		internal static void EnsureRegistered() {
		}

		internal static DependencyObject GetOwningPopupControl(DependencyObject element) {
			return FindOwningPopup(element);
		}

		/// <summary>Closes every open popup.</summary>
		internal static void CloseAllPopups(PopupCloseReason reason) {
			foreach (DependencyObject owner in current.openPopups.ToArray()) {
				IPopupControl control = owner as IPopupControl;
				if (control != null)
					control.PopupCloseReason = reason;
				owner.SetValue(IsPopupOpenProperty, false);
			}
		}

		/// <summary>Returns the control whose popup holds the element, or null.</summary>
		internal static DependencyObject FindOwningPopup(DependencyObject element) {
			DependencyObject item = element;
			while (item != null) {
				Popup popup = item as Popup;
				if (popup != null)
					return popup.TemplatedParent ?? popup.Parent ?? popup.PlacementTarget;
				DependencyObject parent = VisualTreeHelperExtended.IsVisual(item) ? VisualTreeHelper.GetParent(item) : null;
				item = parent ?? LogicalTreeHelper.GetParent(item);
			}
			return null;
		}

		internal static PopupOwner GetPopupOwner(DependencyObject element) {
			DependencyObject owner = FindOwningPopup(element);
			return (owner == null) ? null : new PopupOwner(owner);
		}

		private static object CoerceIsPopupOpen(DependencyObject d, object value) {
			IPopupControl control = d as IPopupControl;
			if ((control != null) && true.Equals(value) && false.Equals(d.GetValue(IsPopupOpenProperty)) && (!control.OnPopupOpening()))
				return false;
			return value;
		}

		private static void OnIsPopupOpenPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
			IPopupControl control = d as IPopupControl;
			current.openPopups.Remove(d);
			if (true.Equals(e.NewValue)) {
				current.openPopups.Add(d);
				if (control != null)
					control.OnPopupOpened();
			}
			else if (control != null) {
				control.OnPopupClosed();
				control.PopupCloseReason = PopupCloseReason.Unknown;
			}
		}
	}

	/// <summary>The key tips that let the keyboard reach ribbon controls.</summary>
	public class KeyTipService {
		private static readonly KeyTipService current = new KeyTipService();

		public static readonly DependencyProperty AccessTextProperty = DependencyProperty.RegisterAttached("AccessText", typeof(string), typeof(KeyTipService), new FrameworkPropertyMetadata(null, null, CoerceAccessText));
		public static readonly DependencyProperty CustomKeyTipPlacementCallbackProperty = DependencyProperty.RegisterAttached("CustomKeyTipPlacementCallback", typeof(CustomKeyTipPlacementCallback), typeof(KeyTipService), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty IsKeyTipScopeProperty = DependencyProperty.RegisterAttached("IsKeyTipScope", typeof(bool), typeof(KeyTipService), new FrameworkPropertyMetadata(false));

		private KeyTipService() {
		}

		internal static KeyTipService Current {
			get { return current; }
		}

		/// <summary>Coerces key tip access text to upper case.</summary>
		internal static object CoerceAccessText(DependencyObject d, object value) {
			string text = value as string;
			return (text == null) ? value : text.ToUpper(CultureInfo.CurrentCulture);
		}

		/// <summary>Returns the vertical offset that centers a key tip on a row (A to D) of a ribbon group.</summary>
		internal static double CalculateCenteredKeyTipOffset(Rect bounds, Size keyTipSize, bool isMinimized, char row) {
			double offset;
			switch (row) {
				case 'A': offset = RibbonMeasurements.GroupControlKeyTipRowAOffset; break;
				case 'B': offset = RibbonMeasurements.GroupControlKeyTipRowBOffset; break;
				case 'C': offset = RibbonMeasurements.GroupControlKeyTipRowCOffset; break;
				default: offset = RibbonMeasurements.GroupControlKeyTipRowDOffset; break;
			}
			return Math.Round(bounds.Top + offset - keyTipSize.Height / 2);
		}

		public static void SetCustomKeyTipPlacementCallback(DependencyObject obj, CustomKeyTipPlacementCallback value) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			obj.SetValue(CustomKeyTipPlacementCallbackProperty, value);
		}

		/// <summary>Enters key tip mode for the scope of the ribbon. The key tip overlay is not in the source; the scope takes the keyboard focus.</summary>
		internal void ShowKeyTips(Ribbon ribbon, UIElement scope) {
			scope.Focus();
		}
	}

	/// <summary>A control that reports its <see cref="RibbonControlService.ControlFlags"/>.</summary>
	internal interface IControlFlagsProvider {
		RibbonControlService.ControlFlags GetFlags();
	}

	internal static class ControlFlagsExtensions {
		internal static bool IsSet(this RibbonControlService.ControlFlags flags, RibbonControlService.ControlFlags flag) {
			return (flags & flag) == flag;
		}
	}

	/// <summary>Properties and events that the ribbon's controls share.</summary>
	public static class RibbonControlService {
		/// <summary>Flags of a ribbon control.</summary>
		[Flags]
		internal enum ControlFlags {
			None = 0,
			ContextMenu = 1,
		}

		public static readonly RoutedEvent ActiveItemChangedEvent = EventManager.RegisterRoutedEvent("ActiveItemChanged", RoutingStrategy.Bubble, typeof(EventHandler<ObjectPropertyChangedRoutedEventArgs>), typeof(RibbonControlService));
		public static readonly RoutedEvent ItemClickEvent = EventManager.RegisterRoutedEvent("ItemClick", RoutingStrategy.Bubble, typeof(EventHandler<ObjectItemRoutedEventArgs>), typeof(RibbonControlService));

		public static readonly DependencyProperty ContextProperty = DependencyProperty.RegisterAttached("Context", typeof(ControlContext), typeof(RibbonControlService), new FrameworkPropertyMetadata(ControlContext.None));
		public static readonly DependencyProperty IdProperty = DependencyProperty.RegisterAttached("Id", typeof(string), typeof(RibbonControlService), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty ImageSourceLargeProperty = DependencyProperty.RegisterAttached("ImageSourceLarge", typeof(ImageSource), typeof(RibbonControlService), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty ImageSourceSmallProperty = DependencyProperty.RegisterAttached("ImageSourceSmall", typeof(ImageSource), typeof(RibbonControlService), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty LabelProperty = DependencyProperty.RegisterAttached("Label", typeof(string), typeof(RibbonControlService), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty MenuItemDescriptionProperty = DependencyProperty.RegisterAttached("MenuItemDescription", typeof(string), typeof(RibbonControlService), new FrameworkPropertyMetadata(null));
		public static readonly DependencyProperty VariantSizeProperty = DependencyProperty.RegisterAttached("VariantSize", typeof(VariantSize), typeof(RibbonControlService), new FrameworkPropertyMetadata(VariantSize.Large));

		public static string GetId(DependencyObject obj) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			return (string)obj.GetValue(IdProperty);
		}

		public static ImageSource GetImageSourceSmall(DependencyObject obj) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			return (ImageSource)obj.GetValue(ImageSourceSmallProperty);
		}

		public static string GetLabel(DependencyObject obj) {
			if (obj == null)
				throw new ArgumentNullException("obj");
			return (string)obj.GetValue(LabelProperty);
		}

		/// <summary>Makes the element a scope for the access keys of its content.</summary>
		internal static void OnAccessKeyPressed(object sender, AccessKeyPressedEventArgs e) {
			if ((!e.Handled) && (e.Scope == null))
				e.Scope = sender;
		}

		// No control of this assembly draws content outside its own bounds, so a panel reserves no margin for it.
		internal static bool GetIsExternalContentSupported(UIElement element) { return false; }
		internal static bool IsExternalContentBeingRendered(UIElement element) { return false; }
		internal static Size GetPaddedMargin(UIElement element) { return new Size(); }
		internal static void RenderChild(DrawingContext drawingContext, UIElement child, Rect bounds) { }
	}

	/// <summary>Gives the children of a group the group's variant size; a collapsed group shows them large in its popup.</summary>
	internal class IVariantSizeConverter : IValueConverter {
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture) {
			return (value is VariantSize) && ((VariantSize)value == VariantSize.Collapsed) ? VariantSize.Large : value;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) {
			return DependencyProperty.UnsetValue;
		}
	}

	public partial class ScreenTipService {
		/// <summary>Returns whether a screen tip is set on the element itself or comes from its command.</summary>
		internal static bool IsScreenTipDefined(DependencyObject obj) {
			return HasScreenTipContent(obj);
		}

		/// <summary>Returns the command UI provider that supplies the element's screen tip, or null.</summary>
		internal static object GetScreenTipSource(DependencyObject obj) {
			ICommandSource source = obj as ICommandSource;
			return (source == null) ? null : RibbonCommandUIManager.GetProvider(source.Command);
		}
	}

	public partial class MiniToolBarService {
		/// <summary>Shows the mini toolbar of a context menu that opened.</summary>
		internal static void Show(QuaneniaSoftware.Windows.Controls.Ribbon.Controls.ContextMenu contextMenu) {
			ProcessContextMenuOpened(contextMenu);
		}

		internal static bool IsInMiniToolBar(DependencyObject element, bool checkPopups) {
			return IsMiniToolBarElement(element, checkPopups);
		}
	}

	public static partial class RibbonMeasurements {
		/// <summary>Returns the width of the minimize, maximize and close buttons of a ribbon window's title bar.</summary>
		internal static double GetWindowButtonsWidth(bool isGlassActive, ResizeMode resizeMode) {
			return (resizeMode == ResizeMode.NoResize ? 1 : 3) * RibbonTitleBarButtonWidth;
		}
	}
}
