namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	/// <summary>
	/// Represents a control that contains a button in a popup context.
	/// </summary>
	public class QuickAccessToolBarCustomizeButton : PopupButton {

		// Static members
		
		/// <summary>
		/// Initializes the <see cref="QuickAccessToolBarCustomizeButton"/> type.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static QuickAccessToolBarCustomizeButton() {
			// Set the default style
			System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(QuickAccessToolBarCustomizeButton), new System.Windows.FrameworkPropertyMetadata(typeof(QuickAccessToolBarCustomizeButton)));

			// Override Context
			UI.RibbonControlService.ContextProperty.OverrideMetadata(typeof(QuickAccessToolBarCustomizeButton), new System.Windows.FrameworkPropertyMetadata(ControlContext.QuickAccessToolBarCustomizeButton)); 

			// Ensure this control can't be cloned/copied
			UI.CloneService.CanCloneToQuickAccessToolBarProperty.OverrideMetadata(typeof(QuickAccessToolBarCustomizeButton), new System.Windows.FrameworkPropertyMetadata(false));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="QuickAccessToolBarCustomizeButton"/> class.
		/// </summary>
		public QuickAccessToolBarCustomizeButton() {}
	}
}
