using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.UI {
	/// <summary>
	/// Provides information about various elements and their measurements in a <see cref="Ribbon" />.
	/// </summary>
	public static partial class RibbonMeasurements {
		#region Constants

		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of an <see cref="ApplicationButton" /> element.
		/// </summary>
		/// <value><c>44d</c></value>
		public const double ApplicationButtonHeight = 44.0;
		
		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of an <see cref="ApplicationButton" /> element.
		/// </summary>
		/// <value><c>44d</c></value>
		public const double ApplicationButtonWidth = 44.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of <see cref="ButtonBase" /> elements displayed with large icons.
		/// </summary>
		/// <value><c>38d</c></value>
		public const double ButtonBaseLargeIconHeight = 38.0;

		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a <see cref="ContextualTabGroupContainer" /> element.
		/// </summary>
		/// <value><c>28d</c></value>
		public const double ContextualTabGroupContainerHeight = 28.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a <see cref="GroupDialogLauncherButton" /> element.
		/// </summary>
		/// <value><c>14d</c></value>
		public const double GroupDialogLauncherButtonHeight = 14.0;

		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of a <see cref="GroupDialogLauncherButton" /> element.
		/// </summary>
		/// <value><c>15d</c></value>
		public const double GroupDialogLauncherButtonWidth = 15.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a <see cref="Group" /> element.
		/// </summary>
		/// <value><c>87d</c></value>
		public const double GroupHeight = 87.0;

		/// <summary>
		/// Specifies the vertical offset, in device-independent units (1/96th inch per unit), between the top of a <see cref="Group" /> element and a large control displayed in the groupbox before key tip positions change.
		/// </summary>
		/// <value><c>2d</c></value>
		public const double GroupControlKeyTipRowAOffset = 2.0;
		
		/// <summary>
		/// Specifies the vertical offset, in device-independent units (1/96th inch per unit), between the top of a <see cref="Group" /> element and a large control displayed in the groupbox before key tip positions change.
		/// </summary>
		/// <value><c>36d</c></value>
		public const double GroupControlKeyTipRowBOffset = 36.0;

		/// <summary>
		/// Specifies the vertical offset, in device-independent units (1/96th inch per unit), between the top of a <see cref="Group" /> element and a large control displayed in the groupbox before key tip positions change.
		/// </summary>
		/// <value><c>72d</c></value>
		public const double GroupControlKeyTipRowCOffset = 72.0;

		/// <summary>
		/// Specifies the vertical offset, in device-independent units (1/96th inch per unit), between the top of a <see cref="Group" /> element and a large control displayed in the groupbox before key tip positions change.
		/// </summary>
		/// <value><c>94d</c></value>
		public const double GroupControlKeyTipRowDOffset = 94.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a <see cref="Group" /> element's label.
		/// </summary>
		/// <value><c>15d</c></value>
		public const double GroupLabelHeight = 15.0;

		/// <summary>
		/// Specifies the minimum width, in device-independent units (1/96th inch per unit), of a <see cref="Group" /> element.
		/// </summary>
		/// <value><c>32d</c></value>
		public const double GroupMinWidth = 32.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a horizontal scroll bar.
		/// </summary>
		/// <value><c>17d</c></value>
		public const double HorizontalScrollBarHeight = 17.0;

		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a large <see cref="MenuItem" /> element.
		/// </summary>
		/// <value><c>44d</c></value>
		public const double MenuItemLargeHeight = MenuItemLargeIconColumnWidth + 4.0;
		
		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of the column containing the icons of a large <see cref="MenuItem" /> element.
		/// </summary>
		/// <value><c>40d</c></value>
		public const double MenuItemLargeIconColumnWidth = 40.0;

		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of the column containing the submenu popup glyph of a large <see cref="MenuItem" /> element.
		/// </summary>
		/// <value><c>25d</c></value>
		public const double MenuItemLargePopupColumnWidth = 25.0;

		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a small <see cref="MenuItem" /> element.
		/// </summary>
		/// <value><c>22d</c></value>
		public const double MenuItemSmallHeight = 22.0;
		
		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of the column containing the icons of a small <see cref="MenuItem" /> element.
		/// </summary>
		/// <value><c>26d</c></value>
		public const double MenuItemSmallIconColumnWidth = 26.0;

		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of the column containing the submenu popup glyph of a small <see cref="MenuItem" /> element.
		/// </summary>
		/// <value><c>23d</c></value>
		public const double MenuItemSmallPopupColumnWidth = 23.0;

		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of the resize grip on a <see cref="Popup" /> element hosting a <see cref="GalleryControl" />.
		/// </summary>
		/// <value>11d</value>
		public const double PopupGalleryResizeGripHeight = 11.0;

		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of a system button in the <see cref="QuickAccessToolBar" /> element.
		/// </summary>
		/// <value><c>13d</c></value>
		public const double QuickAccessToolBarSystemButtonWidth = 13.0;

		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a large <see cref="RibbonControl" />.
		/// </summary>
		/// <value><c>66d</c></value>
		public const double RibbonControlLargeHeight = 66.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a small <see cref="RibbonControl" />.
		/// </summary>
		/// <value><c>22d</c></value>
		public const double RibbonControlSmallHeight = 22.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a <see cref="GalleryControl" />.
		/// </summary>
		/// <value><c>60d</c></value>
		public const double RibbonGalleryHeight = 60.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a button displayed in the <see cref="RibbonWindow" /> title bar.
		/// </summary>
		/// <value><c>25d</c></value>
		public const double RibbonTitleBarButtonHeight = 25.0;

		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of a button displayed in the <see cref="RibbonWindow" /> title bar.
		/// </summary>
		/// <value><c>25d</c></value>
		public const double RibbonTitleBarButtonWidth = 25.0;

		/// <summary>
		/// Specifies the minimum width, in device-independent units (1/96th inch per unit), of the <see cref="RibbonWindow" /> title text.
		/// </summary>
		/// <value><c>50d</c></value>
		public const double RibbonWindowTitleBarTextMinWidth = 50.0;
		
		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of the part of a <see cref="RibbonSplitButton" /> that allows a button's second action to be invoked with the mouse.
		/// </summary>
		/// <value><c>12d</c></value>
		public const double SplitButtonPopupPartWidth = 12.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a <see cref="StatusBar" />.
		/// </summary>
		/// <value><c>23d</c></value>
		public const double StatusBarHeight = 23.0;

		/// <summary>
		/// Specifies the base height, in device-independent units (1/96th inch per unit), of a <see cref="ButtonBase" /> element used in a <see cref="StatusBar" />.
		/// </summary>
		/// <value><c>18d</c></value>
		public const double StatusBarButtonBaseHeight = 18.0;

		/// <summary>
		/// Specifies the width, in device-independent units (1/96th inch per unit), of a vertical scroll bar.
		/// </summary>
		/// <value><c>17d</c></value>
		public const double VerticalScrollBarWidth = 17.0;
		
		/// <summary>
		/// Specifies the height, in device-independent units (1/96th inch per unit), of a window-provided title bar or window caption.
		/// </summary>
		/// <value><c>24d</c></value>
		public const double WindowCaptionHeight = 24.0;

		#endregion


		#region Fields

		#region Static

		#region GridLength

		/// <summary>
		/// Defines the <see cref="GridLength" /> raw value of the <see cref="ButtonBaseLargeIconHeight" /> constant.
		/// </summary>
		public static readonly GridLength ButtonBaseLargeIconHeightGridLength = new GridLength(ButtonBaseLargeIconHeight);

		/// <summary>
		/// Defines the <see cref="GridLength" /> raw value of the <see cref="GroupLabelHeight" /> constant.
		/// </summary>
		public static readonly GridLength GroupLabelHeightGridLength = new GridLength(GroupLabelHeight);

		/// <summary>
		/// Defines the <see cref="GridLength" /> raw value of the <see cref="MenuItemLargeIconColumnWidth" /> constant.
		/// </summary>
		public static readonly GridLength MenuItemLargeIconColumnWidthGridLength = new GridLength(MenuItemLargeIconColumnWidth);

		/// <summary>
		/// Defines the <see cref="GridLength" /> raw value of the <see cref="MenuItemLargePopupColumnWidth" /> constant.
		/// </summary>
		public static readonly GridLength MenuItemLargePopupColumnWidthGridLength = new GridLength(MenuItemLargePopupColumnWidth);

		/// <summary>
		/// Defines the <see cref="GridLength" /> raw value of the <see cref="MenuItemSmallIconColumnWidth" /> constant.
		/// </summary>
		public static readonly GridLength MenuItemSmallIconColumnWidthGridLength = new GridLength(MenuItemSmallIconColumnWidth);
		
		/// <summary>
		/// Defines the <see cref="GridLength" /> raw value of the <see cref="MenuItemSmallPopupColumnWidth" /> constant.
		/// </summary>
		public static readonly GridLength MenuItemSmallPopupColumnWidthGridLength = new GridLength(MenuItemSmallPopupColumnWidth);
		
		/// <summary>
		/// Defines the <see cref="GridLength" /> raw value of the <see cref="SplitButtonPopupPartWidth" /> constant.
		/// </summary>
		public static readonly GridLength SplitButtonPopupPartWidthGridLength = new GridLength(SplitButtonPopupPartWidth);
		#endregion
		
		#endregion

		#endregion

		#region Properties

		#region Static

		#region CaptionFontSize

		/// <summary>
		/// Gets the size, in DIPs (1/96th inch per unit), of the caption font.
		/// </summary>
		/// <value>The size, in DIPs (1/96th inch per unit), of the caption font.</value>
		internal static double CaptionFontSize {
			get { return SystemFonts.CaptionFontSize; }
		}
		#endregion
		
		#region CaptionHeight

		internal static double CaptionHeight(bool isDwm, ResizeMode resizeMode) {
			if (isDwm)
				return (7.75 * SystemFonts.CaptionFontSize + 3.0) * ((resizeMode == ResizeMode.NoResize) ? 0.5 : 1);
			else
				return (25.0 * ((resizeMode == ResizeMode.NoResize) ? 1 : 3));
		}
		#endregion
		
		#region UIFontSize

		/// <summary>
		/// Gets the size, in DIPs (1/96th inch per unit), of the font for Ribbon elements.
		/// </summary>
		/// <value>The size, in DIPs (1/96th inch per unit), of the font for Ribbon elements.</value>
		public static double UIFontSize {
			get {
				if (RibbonFonts.HasSegoeUI())
					return (SystemFonts.MenuFontSize * 0.75 - 1) / 0.75;
				else
					return SystemFonts.MenuFontSize;
			}
		}
		#endregion

		#endregion

		#endregion
	}
}
