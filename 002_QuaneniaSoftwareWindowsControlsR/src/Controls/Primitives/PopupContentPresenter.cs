namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives
{
	using QuaneniaSoftware.Media;
	using QuaneniaSoftware.Windows;
	using QuaneniaSoftware.Windows.Controls;
	using QuaneniaSoftware.Windows.Controls.Ribbon;
	using QuaneniaSoftware.Windows.Media;
	using System.Diagnostics.CodeAnalysis;
	using System.Windows;
	using System.Windows.Automation.Peers;
	using System.Windows.Controls;
	using System.Windows.Controls.Primitives;
	using System.Windows.Input;

	/// <summary>
	/// Represents a presenter of content within a popup.
	/// </summary>
	/// <remarks>
	/// When hosted in a <see cref="PopupScrollViewer"/>, this control measures its content to the width of the scroll viewer's measure constraint.
	/// </remarks>
	/// <threadsafety static="true" instance="false"/>
	/// <preliminary/>
	public class PopupContentPresenter : ContentPresenter
	{
		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline") ]
		static PopupContentPresenter() 
		{
			Control.IsTabStopProperty.OverrideMetadata(typeof(PopupContentPresenter), new FrameworkPropertyMetadata(false));
			KeyboardNavigation.DirectionalNavigationProperty.OverrideMetadata(typeof(PopupContentPresenter), new FrameworkPropertyMetadata(KeyboardNavigationMode.Cycle));
			KeyboardNavigation.TabNavigationProperty.OverrideMetadata(typeof(PopupContentPresenter), new FrameworkPropertyMetadata(KeyboardNavigationMode.Cycle));
			UIElement.FocusableProperty.OverrideMetadata(typeof(PopupContentPresenter), new FrameworkPropertyMetadata(true));
		}

		/// <summary>
		/// Provides measurement logic for <see cref="MeasureOverride"/>.
		/// </summary>
		/// <param name="constraint">A <see cref="Size"/> that represents the upper size limit.</param>
		/// <returns>A <see cref="Size"/>.</returns>
		protected override Size MeasureOverride(Size constraint) 
		{
			PopupScrollViewer scrollViewer = (PopupScrollViewer)VisualTreeHelperExtended.GetAncestor(this, typeof(PopupScrollViewer));
			if (scrollViewer != null)
				constraint.Width = scrollViewer.MeasureConstraint.Width;

			return base.MeasureOverride(constraint);
		}

		/// <summary>
		/// Occurs when the user presses a keyboard key.
		/// </summary>
		/// <param name="e">The event data for the event.</param>
		protected override void OnKeyDown(KeyEventArgs e) 
		{
			ScrollViewerItemsPresenter.HandleScrollKeyFromChild(this, e);
			base.OnKeyDown(e);
		}

	}
}
