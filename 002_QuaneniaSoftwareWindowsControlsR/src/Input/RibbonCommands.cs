/*
 * Holds a fixed set of ribbon commands, each a RibbonCommand whose name matches its property name
 * and whose owner type is Ribbon. Every getter builds its command on first read, stores it in the
 * matching static field and returns that same instance on later reads. Construction uses the
 * name-and-owner overload, so label, images, screen tip fields and input gestures all start unset
 * until callers assign them.
 */
using System.Windows.Controls;


namespace QuaneniaSoftware.Windows.Controls.Ribbon.Input {
	/// <summary>Represents a standard set of routed command objects.</summary>
	public static class RibbonCommands {

		/// <summary>
		/// One backing field per public command; each stays null until its property is first read.
		/// </summary>
		private static RibbonCommand _addToQuickAccessToolBar;
		private static RibbonCommand _applyFilter;
		private static RibbonCommand _closeWindow;
		private static RibbonCommand _customizeQuickAccessToolBar;
		private static RibbonCommand _maximizeWindow;
		private static RibbonCommand _minimizeWindow;
		private static RibbonCommand _removeFromQuickAccessToolBar;
		private static RibbonCommand _restoreWindow;
		private static RibbonCommand _toggleMinimization;
		private static RibbonCommand _togglePin;
		private static RibbonCommand _toggleQuickAccessToolBarLocation;


		/// <summary>
		/// Represents the add-to-quick-access-toolbar command.
		/// </summary>
		public static RibbonCommand AddToQuickAccessToolBar {
			get {
				// The null check makes the first read construct the command and every later read
				// return the cached object; this matters because routed commands are matched by
				// reference when WPF pairs them with command bindings, so a fresh instance per
				// read would not reach handlers bound to an earlier one.
				if (_addToQuickAccessToolBar == null) _addToQuickAccessToolBar = new RibbonCommand("AddToQuickAccessToolBar", typeof(Ribbon));
				return _addToQuickAccessToolBar;
			}
		}


		/// <summary>
		/// Represents the apply-filter command.
		/// </summary>
		public static RibbonCommand ApplyFilter {
			get {
				if (_applyFilter == null) _applyFilter = new RibbonCommand("ApplyFilter", typeof(Ribbon));
				return _applyFilter;
			}
		}


		/// <summary>
		/// Represents the close-window command.
		/// </summary>
		public static RibbonCommand CloseWindow {
			get {
				// Labels or images set on this shared instance show up wherever CloseWindow is
				// used, because the getter never replaces the cached object.
				if (_closeWindow == null) _closeWindow = new RibbonCommand("CloseWindow", typeof(Ribbon));
				return _closeWindow;
			}
		}


		/// <summary>
		/// Represents the customize-quick-access-toolbar command.
		/// </summary>
		public static RibbonCommand CustomizeQuickAccessToolBar {
			get {
				if (_customizeQuickAccessToolBar == null) _customizeQuickAccessToolBar = new RibbonCommand("CustomizeQuickAccessToolBar", typeof(Ribbon));
				return _customizeQuickAccessToolBar;
			}
		}


		/// <summary>
		/// Represents the maximize-window command.
		/// </summary>
		public static RibbonCommand MaximizeWindow {
			get {
				if (_maximizeWindow == null) _maximizeWindow = new RibbonCommand("MaximizeWindow", typeof(Ribbon));
				return _maximizeWindow;
			}
		}


		/// <summary>
		/// Represents the minimize-window command.
		/// </summary>
		public static RibbonCommand MinimizeWindow {
			get {
				if (_minimizeWindow == null) _minimizeWindow = new RibbonCommand("MinimizeWindow", typeof(Ribbon));
				return _minimizeWindow;
			}
		}


		/// <summary>
		/// Represents the remove-from-quick-access-toolbar command.
		/// </summary>
		public static RibbonCommand RemoveFromQuickAccessToolBar {
			get {
				// The string passed here becomes the RoutedCommand Name and is spelled the same as
				// the property.
				if (_removeFromQuickAccessToolBar == null) _removeFromQuickAccessToolBar = new RibbonCommand("RemoveFromQuickAccessToolBar", typeof(Ribbon));
				return _removeFromQuickAccessToolBar;
			}
		}


		/// <summary>
		/// Represents the restore-window command.
		/// </summary>
		public static RibbonCommand RestoreWindow {
			get {
				if (_restoreWindow == null) _restoreWindow = new RibbonCommand("RestoreWindow", typeof(Ribbon));
				return _restoreWindow;
			}
		}


		/// <summary>
		/// Represents the toggle-minimize command.
		/// </summary>
		public static RibbonCommand ToggleMinimization {
			get {
				if (_toggleMinimization == null) _toggleMinimization = new RibbonCommand("ToggleMinimization", typeof(Ribbon));
				return _toggleMinimization;
			}
		}


		/// <summary>
		/// Represents the toggle-pin command.
		/// </summary>
		public static RibbonCommand TogglePin {
			get {
				if (_togglePin == null) _togglePin = new RibbonCommand("TogglePin", typeof(Ribbon));
				return _togglePin;
			}
		}


		/// <summary>
		/// Represents the toggle-quick-access-toolbar-location command.
		/// </summary>
		public static RibbonCommand ToggleQuickAccessToolBarLocation {
			get {
				// Like the other getters, it has no setter and no reset, so the field is set at
				// most once by this getter.
				if (_toggleQuickAccessToolBarLocation == null) _toggleQuickAccessToolBarLocation = new RibbonCommand("ToggleQuickAccessToolBarLocation", typeof(Ribbon));
				return _toggleQuickAccessToolBarLocation;
			}
		}
	}
}
