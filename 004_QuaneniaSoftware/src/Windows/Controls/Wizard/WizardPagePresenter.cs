using System;
using System.Windows;
using QuaneniaSoftware.Windows.Media.Animation;
using QuaneniaSoftware.Windows.Media;

namespace QuaneniaSoftware.Windows.Controls.Wizard
{
	/// <summary>
	/// Displays a <see cref="WizardPage"/>.
	/// </summary>
	public class WizardPagePresenter : TransitionPresenter
	{
		static WizardPagePresenter() {
			// Disable transition on first content set because the WizardPage's page event hasn't fired yet
			Windows.Media.Animation.TransitionPresenter.IsFirstContentTransitionEnabledProperty.OverrideMetadata(typeof(WizardPagePresenter), new FrameworkPropertyMetadata(false));
		}
		
		/// <summary>
		/// Measures the child elements of a <see cref="T:System.Windows.Controls.ContentPresenter"/> and establishes the size of its parent.
		/// </summary>
		/// <param name="availableSize">The available size that a parent element can give to the child elements.</param>
		/// <returns>A <see cref="T:System.Windows.Size"/> that represents the size that is required to arrange child content.</returns>
		protected override Size MeasureOverride(Size availableSize) {
			Size minimumSize = new Size();

			// Default
			minimumSize = base.MeasureOverride(availableSize);

			Wizard wizard = (Wizard)VisualTreeHelperExtended.GetAncestor(this, typeof(Wizard));
			if (wizard != null) {
				// Measure each WizardPage separately
				foreach (WizardPage page in wizard.Items) {
					page.Measure(availableSize);
					minimumSize.Width = Math.Max(minimumSize.Width, page.DesiredSize.Width);
					minimumSize.Height = Math.Max(minimumSize.Height, page.DesiredSize.Height);
				}
			}
	
			minimumSize.Width = Math.Min(minimumSize.Width, availableSize.Width);
			return minimumSize;
		}

		/// <summary>
        /// Invoked when the parent of this visual object is changed.
        /// </summary>
        /// <param name="oldParent">A parent of this visual object.</param>
		protected override void OnVisualParentChanged(DependencyObject oldParent) {
			base.OnVisualParentChanged(oldParent);
			
			Wizard wizard = (Wizard)VisualTreeHelperExtended.GetAncestor(this, typeof(Wizard));
			if (wizard != null) {
				base.IsTransitioningEnabled = !wizard.InDesignMode;
			}
		}
	}
}
