namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	/// <summary>
	/// Represents a control that contains a button in a popup context.
	/// </summary>
	public class QuickAccessToolBarOverflowButton : PopupButton {

		// Static members

		/// <summary>
		/// Initializes the <see cref="QuickAccessToolBarOverflowButton"/> type.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static QuickAccessToolBarOverflowButton() {
			// Set the default style
			System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(QuickAccessToolBarOverflowButton), new System.Windows.FrameworkPropertyMetadata(typeof(QuickAccessToolBarOverflowButton)));
			
			// Override Context
			UI.RibbonControlService.ContextProperty.OverrideMetadata(typeof(QuickAccessToolBarOverflowButton), new System.Windows.FrameworkPropertyMetadata(ControlContext.QuickAccessToolBarOverflowButton));

			// Ensure this control can't be cloned/copied
			UI.CloneService.CanCloneToQuickAccessToolBarProperty.OverrideMetadata(typeof(QuickAccessToolBarOverflowButton), new System.Windows.FrameworkPropertyMetadata(false));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="QuickAccessToolBarOverflowButton"/> class.
		/// </summary>
		public QuickAccessToolBarOverflowButton() {}
	}
}
