// Theme types of the QuaneniaSoftware.Windows.Controls.Ribbon.Themes namespace that the ribbon's code uses;
// the ribbon's source lacks them, and lacks all of its theme XAML.
using QuaneniaSoftware.Windows.Themes;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.Themes {

	/// <summary>The theme color groups of the ribbon that a tint applies to.</summary>
	public enum RibbonTintGroupName {
		ApplicationButtonState,
		ApplicationMenuFooterButtonState,
		ContextMenu,
		ContextualTabGroup,
		RibbonControlState,
		ScrollBar,
		Window,
		WindowTitleBarButton,
		WindowTitleBarButtonAlternate,
	}

	/// <summary>The base of the ribbon's themed resource dictionaries.</summary>
	public abstract class RibbonBaseDictionary : ThemedResourceDictionary {
		public const string GroupName = "Ribbon";

		public override string Group {
			get { return GroupName; }
		}
	}

	/// <summary>
	/// Registers the ribbon's theme dictionaries with the <see cref="ThemeManager"/>. The themed dictionaries
	/// themselves are not in the source, so there is nothing to register.
	/// </summary>
	public class RibbonAssemblyThemedResourceDictionaryRegistrar : AssemblyThemedResourceDictionaryRegistrar {
		public override void Register() {
		}
	}
}
