using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.UI {
	/// <summary>
	/// Contains keys for available styles within this assembly.
	/// </summary>
	public static class RibbonStyles {

		private static ComponentResourceKey buttonKey;
		private static ComponentResourceKey checkBoxKey;
		private static ComponentResourceKey comboBoxKey;
		private static ComponentResourceKey contextMenuKey;
		private static ComponentResourceKey dateTimePickerKey;
		private static ComponentResourceKey monthCalendarKey;
		private static ComponentResourceKey passwordBoxKey;
		private static ComponentResourceKey radioButtonKey;
		private static ComponentResourceKey resizeGripKey;
		private static ComponentResourceKey scrollBarAlternateKey;
		private static ComponentResourceKey scrollBarKey;
		private static ComponentResourceKey scrollViewerAlternateKey;
		private static ComponentResourceKey scrollViewerKey;
		private static ComponentResourceKey statusBarKey;
		private static ComponentResourceKey statusBarItemKey;
		private static ComponentResourceKey statusBarItemAlternateKey;
		private static ComponentResourceKey statusBarSeparatorKey;
		private static ComponentResourceKey statusBarSeparatorAlternateKey;
		private static ComponentResourceKey statusBarSliderDecreaseButtonKey;
		private static ComponentResourceKey statusBarSliderIncreaseButtonKey;
		private static ComponentResourceKey statusBarSliderKey;
		private static ComponentResourceKey textBoxKey;
		private static ComponentResourceKey toolTipKey;
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="Button"/>.
		/// </summary>
		public static ResourceKey ButtonKey {
			get {
				if (buttonKey == null) buttonKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 4));
				return buttonKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="CheckBox"/>.
		/// </summary>
		public static ResourceKey CheckBoxKey {
			get {
				if (checkBoxKey == null) checkBoxKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 1));
				return checkBoxKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="ComboBox"/>.
		/// </summary>
		public static ResourceKey ComboBoxKey {
			get {
				if (comboBoxKey == null) comboBoxKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 4));
				return comboBoxKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="ContextMenu"/>.
		/// </summary>
		public static ResourceKey ContextMenuKey {
			get {
				if (contextMenuKey == null) contextMenuKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 4));
				return contextMenuKey;
			}
		}

		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="DateTimePicker"/>.
		/// </summary>
		public static ResourceKey DateTimePickerKey {
			get {
				if (dateTimePickerKey == null) dateTimePickerKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 16));
				return dateTimePickerKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="MonthCalendar"/>.
		/// </summary>
		public static ResourceKey MonthCalendarKey {
			get {
				if (monthCalendarKey == null) monthCalendarKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 6));
				return monthCalendarKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="PasswordBox"/>.
		/// </summary>
		public static ResourceKey PasswordBoxKey {
			get {
				if (passwordBoxKey == null) passwordBoxKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 0));
				return passwordBoxKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="RadioButton"/>.
		/// </summary>
		public static ResourceKey RadioButtonKey {
			get {
				if (radioButtonKey == null) radioButtonKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 2));
				return radioButtonKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="ResizeGrip"/>.
		/// </summary>
		public static ResourceKey ResizeGripKey {
			get {
				if (resizeGripKey == null) resizeGripKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 18));
				return resizeGripKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the alternate styling for a <see cref="ScrollBar"/>.
		/// </summary>
		public static ResourceKey ScrollBarAlternateKey {
			get {
				if (scrollBarAlternateKey == null) scrollBarAlternateKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 19));
				return scrollBarAlternateKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="ScrollBar"/>.
		/// </summary>
		public static ResourceKey ScrollBarKey {
			get {
				if (scrollBarKey == null) scrollBarKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 6));
				return scrollBarKey;
			}
		}

		/// <summary>
		/// Gets a key uniquely referencing the alternate styling for a <see cref="ScrollViewer"/>.
		/// </summary>
		public static ResourceKey ScrollViewerAlternateKey {
			get {
				if (scrollViewerAlternateKey == null) scrollViewerAlternateKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 15));
				return scrollViewerAlternateKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="ScrollViewer"/>.
		/// </summary>
		public static ResourceKey ScrollViewerKey {
			get {
				if (scrollViewerKey == null) scrollViewerKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 17));
				return scrollViewerKey;
			}
		}

		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="StatusBar"/>.
		/// </summary>
		public static ResourceKey StatusBarKey {
			get {
				if (statusBarKey == null) statusBarKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 8));
				return statusBarKey;
			}
		}

		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="StatusBarItem"/>.
		/// </summary>
		public static ResourceKey StatusBarItemKey {
			get {
				if (statusBarItemKey == null) statusBarItemKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 3));
				return statusBarItemKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the alternate styling for a <see cref="StatusBarItem"/>.
		/// </summary>
		public static ResourceKey StatusBarItemAlternateKey {
			get {
				if (statusBarItemAlternateKey == null) statusBarItemAlternateKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 15));
				return statusBarItemAlternateKey;
			}
		}

		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="StatusBarSeparator"/>.
		/// </summary>
		public static ResourceKey StatusBarSeparatorKey {
			get {
				if (statusBarSeparatorKey == null) statusBarSeparatorKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 3));
				return statusBarSeparatorKey;
			}
		}

		/// <summary>
		/// Gets a key uniquely referencing the alternate styling for a <see cref="StatusBarSeparator"/>.
		/// </summary>
		public static ResourceKey StatusBarSeparatorAlternateKey {
			get {
				if (statusBarSeparatorAlternateKey == null) statusBarSeparatorAlternateKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 18));
				return statusBarSeparatorAlternateKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="StatusBarSlider"/> decrease button.
		/// </summary>
		public static ResourceKey StatusBarSliderDecreaseButtonKey {
			get {
				if (statusBarSliderDecreaseButtonKey == null) statusBarSliderDecreaseButtonKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 3));
				return statusBarSliderDecreaseButtonKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="StatusBarSlider"/> increase button.
		/// </summary>
		public static ResourceKey StatusBarSliderIncreaseButtonKey {
			get {
				if (statusBarSliderIncreaseButtonKey == null) statusBarSliderIncreaseButtonKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 0));
				return statusBarSliderIncreaseButtonKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="StatusBarSlider"/>.
		/// </summary>
		public static ResourceKey StatusBarSliderKey {
			get {
				if (statusBarSliderKey == null) statusBarSliderKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 15));
				return statusBarSliderKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="TextBox"/>.
		/// </summary>
		public static ResourceKey TextBoxKey {
			get {
				if (textBoxKey == null) textBoxKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 4));
				return textBoxKey;
			}
		}
		
		/// <summary>
		/// Gets a key uniquely referencing the styling for a <see cref="ToolTip"/>.
		/// </summary>
		public static ResourceKey ToolTipKey {
			get {
				if (toolTipKey == null) toolTipKey = new ComponentResourceKey(typeof(Ribbon), Module.a("", 4));
				return toolTipKey;
			}
		}

	}
}
