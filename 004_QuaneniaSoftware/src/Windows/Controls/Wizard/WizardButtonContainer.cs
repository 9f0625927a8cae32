using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using QuaneniaSoftware.Windows.Controls.Wizard.Automation.Peers;
using QuaneniaSoftware.Properties.Shared;

namespace QuaneniaSoftware.Windows.Controls.Wizard {
	/// <summary>
	/// Represents a container for wizard buttons.
	/// </summary>
	[TemplatePart(Name = "PART_BackButton", Type = typeof(System.Windows.Controls.Primitives.ButtonBase))]
	[TemplatePart(Name = "PART_CancelButton", Type = typeof(System.Windows.Controls.Primitives.ButtonBase))]
	[TemplatePart(Name = "PART_FinishButton", Type = typeof(System.Windows.Controls.Primitives.ButtonBase))]
	[TemplatePart(Name = "PART_HelpButton", Type = typeof(System.Windows.Controls.Primitives.ButtonBase))]
	[TemplatePart(Name = "PART_NextButton", Type = typeof(System.Windows.Controls.Primitives.ButtonBase))]
	public class WizardButtonContainer : Control {

		#region Private Constants

		private const string ChildBackButtonName = "PART_BackButton";
		private const string ChildCancelButtonName = "PART_CancelButton";
		private const string ChildFinishButtonName = "PART_FinishButton";
		private const string ChildHelpButtonName = "PART_HelpButton";
		private const string ChildNextButtonName = "PART_NextButton";

		#endregion

		#region Static Constructor

		/// <summary>
		/// Initializes a new <see cref="WizardButtonContainer"/>.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline")]
		static WizardButtonContainer() {
			DefaultStyleKeyProperty.OverrideMetadata(typeof(WizardButtonContainer), new FrameworkPropertyMetadata(typeof(WizardButtonContainer)));
			IsTabStopProperty.OverrideMetadata(typeof(WizardButtonContainer), new FrameworkPropertyMetadata(false));
			FocusableProperty.OverrideMetadata(typeof(WizardButtonContainer), new FrameworkPropertyMetadata(false));
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Retrieves the parent <see cref="Wizard"/> object.
		/// </summary>
		/// <returns>A <see cref="Wizard"/>.</returns>
		private Wizard GetParentWizard() {
			DependencyObject visual = this as DependencyObject;

			while (visual != null) {
				Wizard wizard = visual as Wizard;
				if (wizard != null)
					return wizard;

				visual = VisualTreeHelper.GetParent(visual);
			}

			return null;
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets the back button.
		/// </summary>
		/// <value>The back button.</value>
		public ButtonBase BackButton {
			get { return GetTemplateChild(ChildBackButtonName) as ButtonBase; }
		}

		/// <summary>
		/// Gets the cancel button.
		/// </summary>
		/// <value>The cancel button.</value>
		public ButtonBase CancelButton {
			get { return GetTemplateChild(ChildCancelButtonName) as ButtonBase; }
		}

		/// <summary>
		/// Gets the finish button.
		/// </summary>
		/// <value>The finish button.</value>
		public ButtonBase FinishButton {
			get { return GetTemplateChild(ChildFinishButtonName) as ButtonBase; }
		}

		/// <summary>
		/// Gets the help button.
		/// </summary>
		/// <value>The help button.</value>
		public ButtonBase HelpButton {
			get { return GetTemplateChild(ChildHelpButtonName) as ButtonBase; }
		}

		/// <summary>
		/// Gets the next button.
		/// </summary>
		/// <value>The next button.</value>
		public ButtonBase NextButton {
			get { return GetTemplateChild(ChildNextButtonName) as ButtonBase; }
		}

		#endregion

		#region Overridden Methods

		/// <summary>
		/// Invoked when the control template is applied.
		/// </summary>
		public override void OnApplyTemplate() {
			base.OnApplyTemplate();

			// Update the command states
			Wizard wizard = GetParentWizard();
			if (wizard != null)
				wizard.UpdateCommandStates();
		}
		
		/// <summary>
		/// Returns class-specific <see cref="Automation.Peers.AutomationPeer"/> subclass to associate with the <see cref="WizardButtonContainer"/>.
		/// </summary>
		/// <returns>The class-specific <see cref="Automation.Peers.AutomationPeer"/> subclass to associate with the <see cref="WizardButtonContainer"/>.</returns>
		protected override AutomationPeer OnCreateAutomationPeer() {
			return new WizardButtonContainerAutomationPeer(this);
		}

		#endregion

	}

}
