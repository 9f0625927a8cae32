// Enumerations of the QuaneniaSoftware.Windows.Controls.Ribbon.Customization namespace that the ribbon's
// customization classes use; the ribbon's source lacks them.
namespace QuaneniaSoftware.Windows.Controls.Ribbon.Customization {

	/// <summary>The kind of control a <see cref="RibbonControlReference"/> refers to.</summary>
	public enum CommonControlType {
		Other,
		Button,
		CheckBox,
		ComboBox,
		Group,
		PopupButton,
		RadioButton,
		SplitButton,
		TextBox,
	}

	/// <summary>The collection of the ribbon that a <see cref="RibbonControlPath"/> starts from.</summary>
	public enum RibbonControlPathSourceLocation {
		Default,
		ApplicationMenuFooterButtons,
		RibbonQuickAccessToolBarCommonItems,
		RibbonTabPanelItems,
	}
}
