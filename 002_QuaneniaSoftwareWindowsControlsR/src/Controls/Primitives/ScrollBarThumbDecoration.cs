namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives {
	using System.Windows;
    using System.Windows.Controls;

#nullable enable
    /// <summary>
	/// Represents a thumb decoration within a <see cref="ScrollBar"/>.
	/// </summary>
    public class ScrollBarThumbDecoration : ContentControl {

		/// <summary>
		/// Arranges the <see cref="ScrollBarThumbDecoration"/>, collapsing its content when the available
		/// space is too small to show it.
		/// </summary>
		/// <param name="arrangeBounds">The computed size that is used to determine the final size of the element.</param>
		/// <returns>The actual size used by the element.</returns>
		protected override Size ArrangeOverride(Size arrangeBounds) {
			// Only UIElement content is toggled. Exactly 12 counts as too small, so a 30 by 12
			// thumb collapses it.
			if (Content is UIElement content)
				if (arrangeBounds.Width <= 12 || arrangeBounds.Height <= 12)
					content.Visibility = Visibility.Collapsed;
				else
					content.Visibility = Visibility.Visible;
			// Visibility is set before the base arrange so this pass already uses it.
			return base.ArrangeOverride(arrangeBounds);
		}
	}
}
