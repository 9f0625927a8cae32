namespace QuaneniaSoftware.Windows.Controls.Ribbon.Controls.Primitives
{
	using QuaneniaSoftware.Windows.Controls;
	using QuaneniaSoftware.Windows.Media;
	using System;
	using System.Diagnostics.CodeAnalysis;
	using System.Windows;
	using System.Windows.Controls;
	using System.Windows.Media.Animation;

	/// <summary>
	/// Represents a panel that renders items on a grid of rows and columns for a <see cref="RibbonGallery"/>.
	/// </summary>
	/// <threadsafety static="true" instance="false"/>
	public class RibbonGalleryPanel : Panel 
	{
		private double verticalOffset = 0;

		private static readonly DependencyPropertyKey ColumnCountPropertyKey;
		private static readonly DependencyPropertyKey VisibleRowCountPropertyKey;

		/// <summary>
		/// Identifies the <see cref="ColumnCount"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty ColumnCountProperty;

		/// <summary>
		/// Identifies the <see cref="VerticalOffset"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty VerticalOffsetProperty;

		/// <summary>
		/// Identifies the <see cref="VisibleRowCount"/> dependency property.
		/// </summary>
		public static readonly DependencyProperty VisibleRowCountProperty;

		[SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline" )]
		static RibbonGalleryPanel() 
		{
			// Register dependency properties
			ColumnCountPropertyKey = DependencyProperty.RegisterReadOnly("ColumnCount", typeof(int), typeof(RibbonGalleryPanel),
				new FrameworkPropertyMetadata(0, FrameworkPropertyMetadataOptions.AffectsMeasure | FrameworkPropertyMetadataOptions.AffectsArrange));
			VerticalOffsetProperty = DependencyProperty.Register("VerticalOffset", typeof(double), typeof(RibbonGalleryPanel),
				new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsArrange | FrameworkPropertyMetadataOptions.AffectsRender));
			VisibleRowCountPropertyKey = DependencyProperty.RegisterReadOnly("VisibleRowCount", typeof(int), typeof(RibbonGalleryPanel), new FrameworkPropertyMetadata(0));

			ColumnCountProperty = ColumnCountPropertyKey.DependencyProperty;
			VisibleRowCountProperty = VisibleRowCountPropertyKey.DependencyProperty;

			// Override metadata
			UIElement.ClipToBoundsProperty.OverrideMetadata(typeof(RibbonGalleryPanel), new FrameworkPropertyMetadata(true));
		}

		/// <summary>
		/// Returns a value indicating whether the panel can scroll downward.
		/// </summary>
		/// <value>
		///   <see langword="true"/> if the panel can scroll down; otherwise, <see langword="false"/>.
		/// </value>
		internal bool CanScrollLineDown 
		{
			get { return this.verticalOffset < this.ExtentHeight - this.ActualHeight; }
		}

		/// <summary>
		/// Returns a value indicating whether the panel can scroll upward.
		/// </summary>
		/// <value>
		///   <see langword="true"/> if the panel can scroll up; otherwise, <see langword="false"/>.
		/// </value>
		internal bool CanScrollLineUp 
		{
			get { return this.verticalOffset > 0; }
		}

		/// <summary>
		/// Gets or sets the number of columns the panel arranges content into.
		/// </summary>
		/// <value>
		/// An <see cref="int"/> indicating the number of columns. The default value is 0.
		/// </value>
		internal int ColumnCount 
		{
			get { return (int) this.GetValue(ColumnCountProperty); }
			set { this.SetValue(ColumnCountPropertyKey, value); }
		}

		private double ExtentHeight 
		{
			get 
			{
				int totalRows = 
					this.ColumnCount > 0 
					? (int) Math.Ceiling(this.InternalChildren.Count / (double) this.ColumnCount) 
					: 0;
				int scrollableRows = 
					this.VisibleRowCount > 0 
					? (int) Math.Ceiling(totalRows / (double) this.VisibleRowCount) 
					: 0;

				return this.ActualHeight * scrollableRows;
			}
		}

		/// <summary>
		/// Scrolls downward within a <see cref="RibbonGalleryPanel"/>.
		/// </summary>
		internal void LineDown() 
		{
			this.SetVerticalOffset(this.verticalOffset + this.ActualHeight);
		}

		/// <summary>
		/// Scrolls upward within a <see cref="RibbonGalleryPanel"/>.
		/// </summary>
		internal void LineUp() 
		{
			this.SetVerticalOffset(this.verticalOffset - this.ActualHeight);
		}

		/// <summary>
		/// Animates the items of the <see cref="RibbonGalleryPanel"/> to the specified vertical offset.
		/// </summary>
		/// <param name="verticalOffset">A <see cref="double"/> value indicating the vertical offset.</param>
		private void SetVerticalOffset(double verticalOffset) 
		{
			this.verticalOffset = Math.Max(0, Math.Min(this.ExtentHeight - this.ActualHeight, verticalOffset));
			this.BeginAnimation(VerticalOffsetProperty, new DoubleAnimation(this.verticalOffset, new Duration(TimeSpan.FromMilliseconds(250))));
		}

		/// <summary>
		/// Gets or sets the vertical offset of the items in the panel.
		/// </summary>
		/// <value>The vertical offset of the items in the panel. The default value is 0.</value>
		private double VerticalOffset 
		{
			get { return (double) this.GetValue(VerticalOffsetProperty); }
			set { this.SetValue(VerticalOffsetProperty, value); }
		}

		/// <summary>
		/// Gets or sets the number of rows visible in the panel.
		/// </summary>
		/// <value>
		/// An <see cref="int"/> indicating the number of visible rows. The default value is 0.
		/// </value>
		private int VisibleRowCount 
		{
			get { return (int) this.GetValue(VisibleRowCountProperty); }
			set { this.SetValue(VisibleRowCountPropertyKey, value); }
		}

		/// <summary>
		/// Provides placement logic for <see cref="ArrangeOverride"/>.
		/// </summary>
		/// <param name="finalSize">A <see cref="T:System.Windows.Size"/> that represents the final area within the parent that this object should use to arrange itself and its child objects.</param>
		/// <returns>A <see cref="T:System.Windows.Size"/> that represents the actual size that is used after the element is arranged in layout.</returns>
		protected override Size ArrangeOverride(Size finalSize) 
		{
			RibbonGallery gallery = (RibbonGallery) VisualTreeHelperExtended.GetAncestor(this, typeof(RibbonGallery));
			Size itemSize = new Size(0, 0);

			if (gallery != null) 
			{
				this.ColumnCount = gallery.ColumnCount;
				Size galleryItemSize = gallery.ItemSize;
				if (!galleryItemSize.IsEmpty) 
					itemSize = galleryItemSize;
			}

			double x = 0;
			double y = -this.VerticalOffset;
			int x2 = 0;
			int y2 = 0;
			double spaceVertical = (finalSize.Height - itemSize.Height * this.VisibleRowCount) / (this.VisibleRowCount + 1);
			double spaceHorizontal = 0;

			int currentRow = VisibleRowCount;
			switch (currentRow) 
			{
				case 2:
				case 3:
					spaceHorizontal = spaceVertical;
					break;
			}

			for (int i = 0; i < this.InternalChildren.Count; i++) 
			{
				UIElement element = this.InternalChildren[i];
				if (element != null) 
				{
					element.Arrange(new Rect(new Point(x, y + spaceHorizontal + (finalSize.Height - element.DesiredSize.Height) / 2), element.DesiredSize));
					x += itemSize.Width;
				}

				if (++x2 >= this.ColumnCount) 
				{
					y2++;
					x2 = 0;
					x = 0;

					currentRow = VisibleRowCount;
					switch (currentRow) 
					{
						case 2:
							if (y2 % 2 == 1) 
								spaceHorizontal = 2 * spaceVertical + itemSize.Height;
							else 
							{
								y += finalSize.Height;
								spaceHorizontal = spaceVertical;
							}
							break;
						case 3:
							switch (y2 % 3) 
							{
								case 1:
									spaceHorizontal = 2 * spaceVertical + itemSize.Height;
									break;
								case 2:
									spaceHorizontal = 3 * spaceVertical + 2 * itemSize.Height;
									break;
								default:
									y += finalSize.Height;
									spaceHorizontal = spaceVertical;
									break;
							}
							break;
						default:
							y += finalSize.Height;
							break;
					}
				}
			}

			return finalSize;
		}

		/// <summary>
		/// Provides measurement logic for <see cref="MeasureOverride"/>.
		/// </summary>
		/// <param name="availableSize">A <see cref="Size"/> that represents the upper size limit.</param>
		/// <returns>A <see cref="Size"/>.</returns>
		protected override Size MeasureOverride(Size availableSize) 
		{
			RibbonGallery gallery = (RibbonGallery) VisualTreeHelperExtended.GetAncestor(this, typeof(RibbonGallery));
			Size itemSize = Size.Empty;

			if (gallery != null) 
			{
				this.ColumnCount = gallery.ColumnCount;
				Size galleryItemSize = gallery.ItemSize;
				if (!galleryItemSize.IsEmpty) 
					itemSize = galleryItemSize;
			}

			if (this.InternalChildren.Count > 0) 
			{
				// Measure each child to its preferred size
				foreach (UIElement uiElement in this.InternalChildren) 
					uiElement.Measure(new Size(double.PositiveInfinity, availableSize.Height));

				// Initialize the item size to match the first child's desired size
				if (itemSize.IsEmpty) 
				{
					UIElement uiElement = this.InternalChildren[0];
					itemSize = uiElement.DesiredSize;

					if (gallery != null)
						gallery.ItemSize = itemSize;
				}
			}
			else 
			{
				this.ColumnCount = 0;
				this.VisibleRowCount = 0;
				return new Size(0, 0);
			}

			this.VisibleRowCount = 1;

			return new Size(itemSize.Width * this.ColumnCount, itemSize.Height);
		}
	}
}
